/*
 * Holds role options as two numeric literals, three quoted strings and an open-ended list of
 * further quoted strings. Visitors walk them in declaration order: the numerics, then the three
 * named strings, then the list, skipping any unset slot.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class RoleNode : AstNode
{
	public RoleNode(TextRange range) : base(range)
	{
	}

	[Child]
	internal NumericLiteral Head
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal NumericLiteral Tail
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral Primary
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral Secondary
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal QuotedStringLiteral Tertiary
	{
		get => field;
		set
		{
			field = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// The list is built on first read with this node as owner, so adding to it never needs a null
	/// check, and an empty list simply visits nothing.
	/// </summary>
	[Child]
	internal OwnedList<QuotedStringLiteral> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => field ??= new(this);
	}

	public override string NodeName => StringResolver.GetString(-322563914);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Head is not null) visitor.Visit(Head);
		if (Tail is not null) visitor.Visit(Tail);
		if (Primary is not null) visitor.Visit(Primary);
		if (Secondary is not null) visitor.Visit(Secondary);
		if (Tertiary is not null) visitor.Visit(Tertiary);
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
