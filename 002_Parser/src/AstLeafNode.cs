/*
 * Adds only a node name to the single-body statement base.
 */
using Parser.Base;

internal sealed class AstLeafNode : SingleBodyStatement
{
	public AstLeafNode(TextRange textRange)
		: base(textRange)
	{
	}

	public override string NodeName => StringResolver.GetString(-322541638);
}
