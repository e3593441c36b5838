/*
 * Holds two optional fully qualified names, First and Second. Each setter makes this node the
 * parent of the assigned name, and visitors see First then Second, skipping nulls, before the base
 * class's children.
 */
using Parser.Base;

internal sealed class PairNode7 : AstNode
{
    private FullyQualifiedNameNode first;
    private FullyQualifiedNameNode second;

    public PairNode7(TextRange textRange) : base(textRange)
    {
    }

    [Child] internal FullyQualifiedNameNode First 
    {
        get => this.first;
        set
        {
            this.first = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal FullyQualifiedNameNode Second 
    {
        get => this.second;
        set
        {
            this.second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322563874);

    /// <summary>
    /// With both names set, the visitor gets two calls, and First always comes before Second.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
            visitor.Visit(First);
        if (Second != null)
            visitor.Visit(Second);

        base.AcceptChildren(ref visitor);
    }
}
