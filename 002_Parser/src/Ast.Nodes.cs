/*
 * Defines small Db2 syntax nodes that each hold a few child parts: a distribution clause with a
 * type and identifier list, pairs of names or expressions, a list of named expressions, a flagged
 * negation wrapper, a WITH option, and a node with an operand, a condition, an else value and a
 * list. All follow one pattern. Child setters link the child back through SetParentNode, lists are
 * created lazily and owned by their node, and AcceptChildren visits non-null single children
 * before list items and finishes with the base node's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;

/// <summary>
/// Pairs a distribution type tag with the identifiers it applies to. The tag is not visited.
/// </summary>
internal sealed class DistributeByClause : AstNode
{
	private DistributeByType _distributeByType;
	private OwnedList<IdentifierExpression> _items;

	public DistributeByClause(TextRange textRange) : base(textRange)
	{
	}

	internal DistributeByType GetDistributeByType() => _distributeByType;

	internal void SetDistributeByType(DistributeByType value) => _distributeByType = value;

	[Child]
	internal OwnedList<IdentifierExpression> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _items ??= new OwnedList<IdentifierExpression>(this);
	}

	public override string NodeName => StringResolver.GetString(-322514108);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Items != null)
		{
			foreach (var item in Items)
			{
				if (item != null)
					visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Two names followed by a list. Visitors reach First and Second before any list item.
/// </summary>
internal sealed class OperandPairNode2 : AstNode
{
	private OwnedList<PlaceholderNode10> _items;
	private SimpleName _first;
	private SimpleName _second;

	public OperandPairNode2(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal SimpleName First
	{
		get => _first;
		set
		{
			_first = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName Second
	{
		get => _second;
		set
		{
			_second = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<PlaceholderNode10> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _items ??= new OwnedList<PlaceholderNode10>(this);
	}

	public override string NodeName => StringResolver.GetString(-322557308);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (First != null)
			visitor.Visit(First);
		if (Second != null)
			visitor.Visit(Second);
		if (Items != null)
		{
			foreach (var item in Items)
			{
				if (item != null)
					visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// A bare owned list of named expressions. Null entries are skipped when visiting.
/// </summary>
internal sealed class ItemListNode4 : AstNode
{
	private OwnedList<NamedExpression> _items;

	public ItemListNode4(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal OwnedList<NamedExpression> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _items ??= new OwnedList<NamedExpression>(this);
	}

	public override string NodeName => StringResolver.GetString(-322518786);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Items != null)
		{
			foreach (var item in Items)
			{
				if (item != null)
					visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Left and Right are both optional, and a missing side is skipped when visiting.
/// </summary>
internal sealed class OperandPairNode22 : AstNode
{
	private SqlExpression _left;
	private SqlExpression _right;

	public OperandPairNode22(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal SqlExpression Left
	{
		get => _left;
		set
		{
			_left = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Right
	{
		get => _right;
		set
		{
			_right = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322563900);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Left != null)
			visitor.Visit(Left);
		if (Right != null)
			visitor.Visit(Right);
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Wraps one operand with a negation flag. The flag is a separate field that visitors never see;
/// only the operand is walked.
/// </summary>
internal sealed class NotExpression2 : SqlExpression
{
	private bool _isNegated;
	private SqlExpression _operand;

	internal NotExpression2(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal SqlExpression Operand
	{
		get => _operand;
		set
		{
			_operand = value;
			value?.SetParentNode(this);
		}
	}

	/// <summary>
	/// Returns the flag stored by SetNegated, which is false until it is set.
	/// </summary>
	internal bool IsNegated() => _isNegated;

	internal void SetNegated(bool value) => _isNegated = value;

	public override string NodeName => StringResolver.GetString(-322516600);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
			visitor.Visit(Operand);
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Pairs an attribute type tag with an optional qualified-name value. Only the value is visited.
/// </summary>
internal sealed class WithOptionClause : AstNode
{
	private WithOptionAttributeType _attributeType;
	private QualifiedName2 _value;

	public WithOptionClause(TextRange textRange) : base(textRange)
	{
	}

	internal WithOptionAttributeType GetAttributeType() => _attributeType;

	internal void SetAttributeType(WithOptionAttributeType value) => _attributeType = value;

	[Child]
	internal QualifiedName2 Value
	{
		get => _value;
		set
		{
			_value = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322518528);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Value != null)
			visitor.Visit(Value);
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Holds two optional simple names, visited First then Second.
/// </summary>
internal sealed class PairNode : AstNode
{
	private SimpleName _first;
	private SimpleName _second;

	public PairNode(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal SimpleName First
	{
		get => _first;
		set
		{
			_first = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SimpleName Second
	{
		get => _second;
		set
		{
			_second = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322572482);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (First != null)
			visitor.Visit(First);
		if (Second != null)
			visitor.Visit(Second);
		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Three optional expressions and a list of PlainNode items. The expressions are always visited
/// before the list, in the fixed order Operand, Condition, ElseValue.
/// </summary>
internal sealed class ConditionalListNode : AstNode
{
	private OwnedList<PlainNode> _items;
	private SqlExpression _operand;
	private SqlExpression _condition;
	private SqlExpression _elseValue;

	public ConditionalListNode(TextRange textRange) : base(textRange)
	{
	}

	[Child]
	internal SqlExpression Operand
	{
		get => _operand;
		set
		{
			_operand = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression Condition
	{
		get => _condition;
		set
		{
			_condition = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal SqlExpression ElseValue
	{
		get => _elseValue;
		set
		{
			_elseValue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<PlainNode> Items
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get => _items ??= new OwnedList<PlainNode>(this);
	}

	public override string NodeName => StringResolver.GetString(-322556519);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Operand != null)
			visitor.Visit(Operand);
		if (Condition != null)
			visitor.Visit(Condition);
		if (ElseValue != null)
			visitor.Visit(ElseValue);
		if (Items != null)
		{
			foreach (var item in Items)
			{
				if (item != null)
					visitor.Visit(item);
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
