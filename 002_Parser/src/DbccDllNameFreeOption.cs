/*
 * Wraps a single simple name as its only child; setting it links the name back to this node, and
 * visiting skips it when unset.
 */
using Parser.Base;

internal sealed class DbccDllNameFreeOption : AstNode
{
	public DbccDllNameFreeOption(TextRange range) : base(range)
	{
	}

	[Child]
	internal SimpleName Inner
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322557875);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Inner is not null) visitor.Visit(Inner);
		base.AcceptChildren(ref visitor);
	}
}
