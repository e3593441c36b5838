/*
 * Holds an ordered list of SQL expressions in the Db2 syntax tree and hands each non-null item to
 * a visitor before the base node's children.
 */
using Parser.Base;
using Meta;
using Parser.Db2;
using Parser.Db2.Ast;
using Util.Extensions;

internal sealed class ArgumentListNode3 : AstNode
{
	private OwnedList<SqlExpression> items;

	public ArgumentListNode3(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal OwnedList<SqlExpression> Items
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
		get
		{
			// Created on first read with this node as owner, so the visit's null check always
			// passes.
			return items ?? (items = new OwnedList<SqlExpression>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322557375);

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
