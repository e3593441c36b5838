/*
 * Holds an ordered list of SQL expressions as a syntax node and passes each non-null item to a
 * visitor before the base node's children.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class ChildListNode3 : AstNode
{
	private OwnedList<SqlExpression> items;

	public ChildListNode3(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal OwnedList<SqlExpression> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			// Created on first read with this node as owner, so the list is never null.
			return items ?? (items = new OwnedList<SqlExpression>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322557329);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Items != null)
		{
			foreach (var child in Items)
			{
				if (child != null)
				{
					visitor.Visit(child);
				}
			}
		}
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
