/*
 * ALTER SERVER ROLE: the role name and the names of its action (ADD MEMBER, DROP MEMBER,
 * WITH NAME =) in the four name slots; the action kind is held as its type.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;

/// <summary>
/// Stores up to four names and an action kind. The names are visited as children in slot order,
/// while the kind is a plain value that visitors never reach and must be read through GetRoleType.
/// </summary>
internal sealed class AlterServerRoleStatement : Statement
{
    private SimpleName _firstNode;
    private SimpleName _secondNode;
    private SimpleName _thirdNode;
    private SimpleName _fourthNode;
    private AlterServerRoleType _roleType;

    public AlterServerRoleStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName FirstNode
    {
        get => _firstNode;
        // Each setter makes this node the parent of a non-null name; null clears the slot without
        // any parent call.
        set { _firstNode = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName SecondNode
    {
        get => _secondNode;
        set { _secondNode = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName ThirdNode
    {
        get => _thirdNode;
        set { _thirdNode = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName FourthNode
    {
        get => _fourthNode;
        set { _fourthNode = value; value?.SetParentNode(this); }
    }

    internal AlterServerRoleType GetRoleType() => _roleType;

    internal void SetRoleType(AlterServerRoleType value) => _roleType = value;

    public override string NodeName => nameof(AlterServerRoleStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Null slots are skipped, so a statement that fills only some names visits just those,
        // First through Fourth, before the base children.
        if (FirstNode != null) visitor.Visit(FirstNode);
        if (SecondNode != null) visitor.Visit(SecondNode);
        if (ThirdNode != null) visitor.Visit(ThirdNode);
        if (FourthNode != null) visitor.Visit(FourthNode);
        base.AcceptChildren(ref visitor);
    }
}
