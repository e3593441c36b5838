using Parser.Base;

/// <summary>
/// Represents a node without children.
/// </summary>
internal sealed class LeafNode(TextRange span) : AstNode(span)
{
    /// <summary>
    /// Gets the node name for tree visualization.
    /// </summary>
    public override string NodeName => "Db2TypedValue";
}
