/*
 * A leaf node with no children of its own and only a name.
 */
using Parser.Base;

internal sealed class MarkerNode : AstNode
{
	public MarkerNode(TextRange range) : base(range)
	{
	}

	public override string NodeName => StringResolver.GetString(-322517613);
}
