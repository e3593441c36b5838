/*
 * Groups three SQL expressions, a fully qualified name, a simple name and a list of
 * ExpressionQuadNode clauses under one node. Each single-child setter stores the value and sets
 * this node as the parent of a non-null value, and the clause list is owned by this node.
 * AcceptChildren visits the parts in a fixed order (first, second, third, tail, options, then each
 * non-null clause) before the base walk.
 */
using System.Runtime.CompilerServices;
using Parser.Db2;
using Parser.Base;

internal sealed class MultiPartNode : Parser.Base.AstNode
{
	private Parser.Base.OwnedList<ExpressionQuadNode> clauses;

	private SqlExpression firstPart;

	private SqlExpression secondPart;

	private SqlExpression thirdPart;

	private FullyQualifiedNameNode tail;

	private SimpleName options;

	[Parser.Base.Child]
	internal SqlExpression FirstPart
	{
		get
		{
			return firstPart;
		}
		set
		{
			firstPart = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SqlExpression SecondPart
	{
		get
		{
			return secondPart;
		}
		set
		{
			secondPart = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SqlExpression ThirdPart
	{
		get
		{
			return thirdPart;
		}
		set
		{
			thirdPart = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal FullyQualifiedNameNode Tail
	{
		get
		{
			return tail;
		}
		set
		{
			tail = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal SimpleName Options
	{
		get
		{
			return options;
		}
		set
		{
			options = value;
			value?.SetParentNode(this);
		}
	}

	[Parser.Base.Child]
	internal Parser.Base.OwnedList<ExpressionQuadNode> Clauses
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			// The list is created on first read with this node as owner, so callers can add
			// clauses without checking for null. Even a visitor walk creates an empty list on a
			// node that never had clauses.
			return clauses ?? (clauses = new Parser.Base.OwnedList<ExpressionQuadNode>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322543126);

	public MultiPartNode(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (FirstPart != null)
		{
			visitor.Visit(FirstPart);
		}
		if (SecondPart != null)
		{
			visitor.Visit(SecondPart);
		}
		if (ThirdPart != null)
		{
			visitor.Visit(ThirdPart);
		}
		if (Tail != null)
		{
			visitor.Visit(Tail);
		}
		if (Options != null)
		{
			visitor.Visit(Options);
		}
		if (Clauses != null)
		{
			foreach (ExpressionQuadNode current in Clauses)
			{
				if (current != null)
				{
					visitor.Visit(current);
				}
			}
		}
		base.AcceptChildren(ref visitor);
	}
}
