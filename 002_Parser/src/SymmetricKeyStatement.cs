/*
 * One WHEN clause of the statement node in StatementNodes.cs (its WhenClauses); as a symmetric
 * key option, its kind, the ALGORITHM in KeyName and the string values in Option1 to Option3.
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Holds one parsed option as a syntax node: a kind set through SetKeyOptionType, plus four child
/// slots, KeyName and Option1 to Option3. Each child setter stores the node and makes this node its
/// parent. AcceptChildren then visits whichever slots are set, in that order, before the base
/// children.
/// </summary>
internal sealed class SymmetricKeyStatement : AstNode
{
    private SymmetricKeyOptionType _keyOptionType;
    private PunctuationNode _keyName;
    private QuotedStringLiteral _option1;
    private QuotedStringLiteral _option2;
    private QuotedStringLiteral _option3;

    public SymmetricKeyStatement(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The kind is plain data, not a child, so visitors never reach it. It keeps the enum's default
    /// until SetKeyOptionType is called.
    /// </summary>
    internal SymmetricKeyOptionType GetKeyOptionType() => _keyOptionType;

    internal void SetKeyOptionType(SymmetricKeyOptionType value) => _keyOptionType = value;

    [Child]
    internal PunctuationNode KeyName
    {
        get => _keyName;
        set { _keyName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral Option1
    {
        get => _option1;
        set { _option1 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral Option2
    {
        get => _option2;
        set { _option2 = value; value?.SetParentNode(this); }
    }

    [Child]
    internal QuotedStringLiteral Option3
    {
        get => _option3;
        set { _option3 = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(SymmetricKeyStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Unset slots are skipped. For example, a node with only KeyName and Option2 set visits
        // those two, then the base children.
        if (KeyName != null) visitor.Visit(KeyName);
        if (Option1 != null) visitor.Visit(Option1);
        if (Option2 != null) visitor.Visit(Option2);
        if (Option3 != null) visitor.Visit(Option3);
        base.AcceptChildren(ref visitor);
    }
}
