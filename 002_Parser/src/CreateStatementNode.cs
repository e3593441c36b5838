/*
 * CREATE LOGIN: the login name, its source (FROM WINDOWS | CERTIFICATE | ASYMMETRIC KEY) in
 * Body and the WITH options in Arguments.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Holds a CREATE LOGIN statement's parts as child nodes. Each setter makes this node the parent of
/// a non-null value, and AcceptChildren visits the name, the body and each argument in that order
/// before the base's children.
/// </summary>
internal sealed class CreateStatementNode : Statement
{
    private SimpleName _name;
    private PairedBodyNode _body;
    private OwnedList<CreateLoginNode> _arguments;

    public CreateStatementNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Name
    {
        get => _name;
        set { _name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairedBodyNode Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<CreateLoginNode> Arguments => _arguments ??= new OwnedList<CreateLoginNode>(this);

    public override string NodeName => nameof(CreateStatementNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Body != null) visitor.Visit(Body);
        // Reads the field, not the property, so a list that was never asked for is not created
        // just to be visited.
        if (_arguments != null)
            foreach (var item in _arguments)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
