/*
 * Holds one bound of a window frame: a bound kind, read and written through GetBoundType and
 * SetBoundType, and an optional numeric offset child. Only the offset is a tree child, so a
 * visitor reaches the offset, while the bound kind stays a plain field the visitor never sees.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class WindowFrameBound : AstNode
{
    public WindowFrameBound(TextRange textRange) : base(textRange)
    {

    }
    internal WindowFrameBoundType GetBoundType()
    {
        return this.boundType;
    }

    internal void SetBoundType(WindowFrameBoundType value)
    {
        boundType = value;
    }

    private WindowFrameBoundType boundType;
    private NumericLiteral offset;

    [Child]
    internal NumericLiteral Offset
    {
        get
        {
            return this.offset;
        }
        set
        {
            this.offset = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "SemanticWindowFramePart";

    public override
    void AcceptChildren<TVisitor>(ref TVisitor visitor)

    {

        if (this.Offset != null)
        {

            visitor.Visit(this.Offset);

        }

        base.AcceptChildren(ref visitor);
    }
}
