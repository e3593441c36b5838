/*
 * Groups a Teradata statement's prologue name expression with four child lists and visits them in
 * a fixed order: Prologue, Declarations, Constraints, Directives, Clauses, then the base node's
 * children. Each list is created on first read with this node as owner.
 */
using Parser.Base;
using System.Runtime.CompilerServices;
using Parser.Teradata.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Synapse;

internal sealed class BlockStatement6 : Parser.Teradata.Ast.Statement
{
	private OwnedList<TableOption> declarations;

	private OwnedList<ColumnReference2> constraints;

	private OwnedList<ExpressionListNode2> directives;

	private OwnedList<TableIndexOptions> clauses;

	private QualifiedNameExpression prologue;

	public BlockStatement6(TextRange textRange)
		: base(textRange)
	{
	}

	[Child]
	internal QualifiedNameExpression Prologue
	{
		get => prologue;
		set
		{
			// Setting null clears the prologue without parenting anything.
			prologue = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal OwnedList<TableOption> Declarations
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return declarations ?? (declarations = new OwnedList<TableOption>(this));
		}
	}

	[Child]
	internal OwnedList<ColumnReference2> Constraints
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return constraints ?? (constraints = new OwnedList<ColumnReference2>(this));
		}
	}

	[Child]
	internal OwnedList<ExpressionListNode2> Directives
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return directives ?? (directives = new OwnedList<ExpressionListNode2>(this));
		}
	}

	[Child]
	internal OwnedList<TableIndexOptions> Clauses
	{
		[MethodImpl(MethodImplOptions.AggressiveInlining)]
		get
		{
			return clauses ?? (clauses = new OwnedList<TableIndexOptions>(this));
		}
	}

	public override string NodeName => StringResolver.GetString(-322620628);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (Prologue != null)
		{
			visitor.Visit(Prologue);
		}
		// Reading each list through its getter creates it, so these checks never fail and a visit
		// allocates any list not yet used.
		if (Declarations != null)
		{
			// Null entries in a list are skipped rather than passed to the visitor.
			foreach (var child in Declarations)
			{
				if (child != null)
				{
					visitor.Visit(child);
				}
			}
		}
		if (Constraints != null)
		{
			foreach (var child in Constraints)
			{
				if (child != null)
				{
					visitor.Visit(child);
				}
			}
		}
		if (Directives != null)
		{
			foreach (var child in Directives)
			{
				if (child != null)
				{
					visitor.Visit(child);
				}
			}
		}
		if (Clauses != null)
		{
			foreach (var child in Clauses)
			{
				if (child != null)
				{
					visitor.Visit(child);
				}
			}
		}
		// Base children are visited after all of this node's own children.
		base.AcceptChildren<TVisitor>(ref visitor);
	}
}
