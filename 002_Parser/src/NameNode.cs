/*
 * A name option of a statement (the Options child of the Sybase statement node that holds it).
 */
using Parser.Base;

internal sealed class NameNode : AstNode
{
    public NameNode(TextRange textRange) : base(textRange)
    {
    }

    private SimpleName _reference;

    /// <summary>The name the option gives: PRIMARY or a column name.</summary>
    internal SimpleName Reference
    {
        get => _reference;
        set { _reference = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(NameNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Reference != null) visitor.Visit(Reference);
        base.AcceptChildren(ref visitor);
    }
}
