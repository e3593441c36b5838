/*
 * A table or index option given as name = identifier (the index option, the LOCK option).
 */
using Parser.Base;

internal sealed class AssignedIdentifierOption : AstNode
{
    public AssignedIdentifierOption(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AssignedIdentifierOption);

    /// <summary>The value after the equals sign.</summary>
    [Child]
    internal SqlExpression Value
    {
        get;
        set { field = value; value?.SetParentNode(this); }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null) visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}
