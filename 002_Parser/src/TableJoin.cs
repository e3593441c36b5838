/*
 * Records one join step: a join kind held as a plain value, plus the joined table and an optional
 * condition, both owned as children. A visit reads the fields directly and passes the table, then
 * the condition, then the base children; the join kind is never visited.
 */
using Parser.Base;
using Parser.Teradata;
using Expression = Parser.Teradata.Ast.Expression;

internal sealed class TableJoin : AstNode
{
	private TableJoinType _joinType;
	private TableReferenceNode2? _table;
	private Expression? _condition;

	public TableJoin(TextRange text) : base(text)
	{
	}

	internal TableJoinType GetJoinType() => _joinType;

	internal void SetJoinType(TableJoinType value) => _joinType = value;

	[Child]
	internal TableReferenceNode2? Table
	{
		get => _table;
		set
		{
			_table = value;
			value?.SetParentNode(this);
		}
	}

	[Child]
	internal Expression? Condition
	{
		get => _condition;
		set
		{
			_condition = value;
			value?.SetParentNode(this);
		}
	}

	public override string NodeName => StringResolver.GetString(-322620342);

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (_table != null) visitor.Visit(_table);
		if (_condition != null) visitor.Visit(_condition);
		base.AcceptChildren(ref visitor);
	}
}
