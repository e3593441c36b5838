/*
 * Models a join between two table references, with a join type, an optional condition, a USING
 * column list and a nested join. ToOmniJoinedTable turns a cross join, or one of the four
 * qualified joins, into a neutral JoinedTable and picks the wrapper by join type. Natural joins
 * are rejected. Setters attach each child to this node. A visit reaches the left and right tables,
 * the nested join and the condition before the USING columns.
 */
using System;
using Parser.Base;
using Parser.Omni;
using Parser.Omni.Ast;

/// <summary>
/// Joined table.
/// </summary>
internal sealed class TableJoinNode : AstNode
{
	/// <summary>
	/// Join type.
	/// </summary>
	private Parser.Db2.TableJoinType joinType;

	/// <summary>
	/// Using clause.
	/// </summary>
	private OwnedList<IdentifierExpression> usingColumns;

	/// <summary>
	/// Left table reference.
	/// </summary>
	private TableReferenceNode3 leftTable;

	/// <summary>
	/// Right table reference.
	/// </summary>
	private TableReferenceNode3 rightTable;

	/// <summary>
	/// Nested join.
	/// </summary>
	private TableJoinNode nextJoin;

	/// <summary>
	/// Join condition.
	/// </summary>
	private Parser.Db2.Ast.Expression condition;

	public TableJoinNode(TextRange range) : base(range)
	{

	}

	/// <summary>
	/// LeftTable and RightTable must both be set for every supported type, since both are converted
	/// without null checks.
	/// </summary>
	internal JoinedTable ToOmniJoinedTable()
	{
		switch (GetJoinType())
		{
			case Parser.Db2.TableJoinType.Cross:
				// A cross join carries no condition, and both the cross join and its wrapper take
				// this node's range.
				var cross = new CrossJoin(TextRange)
				{
					Left = leftTable.ToOmniTableReference(),
					Right = rightTable.ToOmniTableReference(),
				};
				return new JoinedTable(TextRange)
				{
					Type = JoinedTableType.CrossJoin,
					Cross = cross
				};

			case Parser.Db2.TableJoinType.Inner:
			case Parser.Db2.TableJoinType.LeftOuter:
			case Parser.Db2.TableJoinType.RightOuter:
			case Parser.Db2.TableJoinType.FullOuter:
				// Maps the Db2 join type to the neutral type of the same name; for example,
				// LeftOuter becomes TableJoinType.LeftOuter.
				var joinSymbol = GetJoinType() switch
				{
					Parser.Db2.TableJoinType.Inner => TableJoinType.Inner,
					Parser.Db2.TableJoinType.LeftOuter => TableJoinType.LeftOuter,
					Parser.Db2.TableJoinType.RightOuter => TableJoinType.RightOuter,
					Parser.Db2.TableJoinType.FullOuter => TableJoinType.FullOuter,
					_ => throw new ArgumentOutOfRangeException(StringResolver.GetString(-322507368), joinType, null)
				};

				// The qualified join and its wrapper below both take this node's range. With no
				// condition, Specification stays null; otherwise it wraps the converted condition
				// and uses the condition's own range.
				var qualifiedJoin = new QualifiedJoin(TextRange)
				{
					Left = leftTable.ToOmniTableReference(),
					JoinType = joinSymbol,
					Hint = null,
					Right = rightTable.ToOmniTableReference(),
					Specification = (condition == null) ? null : new JoinSpecification(condition.TextRange)
					{
						Condition = condition?.AsOmniExpression(),
					}
				};
				return new JoinedTable(TextRange)
				{
					Type = JoinedTableType.QualifiedJoin,
					Qualified = qualifiedJoin
				};

			// Natural joins, plain or with a side, have no mapping here and always throw.
			case Parser.Db2.TableJoinType.Natural:
			case Parser.Db2.TableJoinType.NaturalLeft:
			case Parser.Db2.TableJoinType.NaturalRight:
				throw new NotSupportedException();

			default:
				throw new ArgumentOutOfRangeException();
		}
	}

	internal Parser.Db2.TableJoinType GetJoinType()
	{
		return joinType;
	}

	internal void SetJoinType(Parser.Db2.TableJoinType value)
	{
		joinType = value;
	}

	[Parser.Base.Child]
	internal TableReferenceNode3 LeftTable
	{
		get => leftTable;
		set
		{
			leftTable = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal TableReferenceNode3 RightTable
	{
		get => rightTable;
		set
		{
			rightTable = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal TableJoinNode NextJoin
	{
		get => nextJoin;
		set
		{
			nextJoin = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal Parser.Db2.Ast.Expression Condition
	{
		get => condition;
		set
		{
			condition = value;
			value?.SetParentNode(this);
		}
	}
	[Parser.Base.Child]
	internal OwnedList<IdentifierExpression> UsingColumns => usingColumns ??= new OwnedList<IdentifierExpression>(this);

	public override string NodeName => StringResolver.GetString(-322516497);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (LeftTable != null)
			visitor.Visit(LeftTable);

		if (RightTable != null)
			visitor.Visit(RightTable);

		if (NextJoin != null)
			visitor.Visit(NextJoin);

		if (Condition != null)
			visitor.Visit(Condition);

		if (UsingColumns != null)
			foreach (var child in UsingColumns)
				if (child != null)
					visitor.Visit(child);

		base.AcceptChildren(ref visitor);
	}
}
