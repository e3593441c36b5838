/*
 * Describes one bound of a Teradata window frame: whether it is unbounded, whether it is
 * exclusive, its direction, and an optional offset expression. Only the offset is visited as a
 * child.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class WindowFrameNode : AstNode
{
    private bool IsUnbounded;
    private bool IsExclusive;
    private FrameDirection Direction;

    public WindowFrameNode(TextRange location) : base(location) {}

    internal bool GetIsUnbounded() => IsUnbounded;
    internal void SetIsUnbounded(bool val) => IsUnbounded = val;

    internal bool GetIsExclusive() => IsExclusive;
    internal void SetIsExclusive(bool val) => IsExclusive = val;

    internal FrameDirection GetDirection() => Direction;
    internal void SetDirection(FrameDirection val) => Direction = val;

    /// <summary>
    /// The offset and the unbounded flag are set independently, and nothing here ties one to the
    /// other.
    /// </summary>
    [Child]
    internal Expression? Offset { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322441561);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Offset != null) visitor.Visit(Offset);
        base.AcceptChildren(ref visitor);
    }
}
