/*
 * Represents a TSQL DROP INDEX statement whose only children are a list of range nodes, visited in
 * order before the base statement's children. The flagged boolean is kept as state outside
 * traversal.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class DropIndexStatement : Parser.TSQL.Base.Ast.Statement
{
	private bool _flagged;

	public DropIndexStatement(TextRange range) : base(range)
	{
	}

	internal bool GetFlagged()
		=> _flagged;

	internal void SetFlagged(bool flagged)
		=> _flagged = flagged;

	[Child]
	internal OwnedList<RangeNode> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => field ??= new(this);
	}

	public override string NodeName => StringResolver.GetString(-322537244);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Items is not null)
		{
			foreach (var node in Items)
			{
				if (node is not null)
				{
					visitor.Visit(node);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
