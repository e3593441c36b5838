/*
 * Defines Db2 and T-SQL statement and clause nodes, several of which translate themselves into the
 * Omni representation. A conversion method builds a new Omni node carrying this node's text range.
 * It copies names through ToOmniFullName, copies child expressions or statements through
 * AsOmniExpression or AsOmniStatement, and maps Db2 enum values onto Omni enums. WhereClauseNode
 * also works in the other direction, building itself from an Omni where clause. Enum and flag
 * settings sit behind Get/Set pairs and are never visited. Node-valued children are parented on
 * assignment and walked by AcceptChildren before the base class's children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

/// <summary>
/// Holds a parsed Db2 trigger: its timing, event and granularity as enums, the replace and when
/// flags, the trigger and table names, an optional condition, one body statement and two child
/// lists.
/// </summary>
internal sealed class TriggerDefinition : Parser.Db2.Ast.Statement
{
	private bool replaceFlag;
	private Parser.Db2.TriggerTiming timing;
	private Parser.Db2.TriggerEvent triggerEvent;
	private Parser.Db2.TriggerGranularity granularity;
	private bool whenFlag;
	private OwnedList<IdentifierExpression> updateColumns;
	private OwnedList<TriggerReferencingNode> extraClauses;
	private QualifiedName2 triggerName;
	private QualifiedName2 tableName;
	private Parser.Db2.Ast.Expression whenCondition;
	private Parser.Db2.Ast.Statement body;

	public TriggerDefinition(Parser.Base.TextRange textRange) : base(textRange) { }

	/// <summary>
	/// TriggerName, TableName and Body must all be set, because each is dereferenced without a
	/// check. The Omni node receives both names, the converted body, a fixed object target, the
	/// mapped timing and one mapped event.
	/// </summary>
	internal Parser.Omni.Ast.CreateTrigger ToOmniCreateTrigger()
	{
		var node = new Parser.Omni.Ast.CreateTrigger(TextRange);
		node.Name = TriggerName.ToOmniFullName();
		node.TableName = TableName.ToOmniFullName();
		var omniBody = Body.AsOmniStatement();
		// If AsOmniStatement returns null for the body, the result gets an empty body array rather
		// than an array holding null.
		node.Body = (null != omniBody ? new Parser.Omni.Ast.Statement[] { omniBody } : new Parser.Omni.Ast.Statement[] { });
		// The target kind is always Object, whatever this node holds.
		node.On = Parser.Omni.TriggerOnType.Object;

		// Only After and InsteadOf are matched explicitly, and every other timing value falls
		// through to Before.
		switch (GetTiming())
		{
			case Parser.Db2.TriggerTiming.After: node.Time = Parser.Omni.TriggerActionTime.After; break;
			case Parser.Db2.TriggerTiming.InsteadOf: node.Time = Parser.Omni.TriggerActionTime.InsteadOf; break;
			default: node.Time = Parser.Omni.TriggerActionTime.Before; break;
		}

		Parser.Omni.TriggerEventType eventType;
		// Events other than Insert, Update and Delete map to Invalid rather than throwing, so the
		// Omni node always gets exactly one event entry.
		switch (GetTriggerEvent())
		{
			case Parser.Db2.TriggerEvent.Insert: eventType = Parser.Omni.TriggerEventType.Insert; break;
			case Parser.Db2.TriggerEvent.Update: eventType = Parser.Omni.TriggerEventType.Update; break;
			case Parser.Db2.TriggerEvent.Delete: eventType = Parser.Omni.TriggerEventType.Delete; break;
			default: eventType = Parser.Omni.TriggerEventType.Invalid; break;
		}

		node.Events = new Parser.Omni.TriggerEventType[] { eventType };
		return node;
	}

	internal bool GetReplaceFlag() { return replaceFlag; }
	internal void SetReplaceFlag(bool value) { replaceFlag = value; }
	internal Parser.Db2.TriggerTiming GetTiming() { return timing; }
	internal void SetTiming(Parser.Db2.TriggerTiming value) { timing = value; }
	internal Parser.Db2.TriggerEvent GetTriggerEvent() { return triggerEvent; }
	internal void SetTriggerEvent(Parser.Db2.TriggerEvent value) { triggerEvent = value; }
	internal Parser.Db2.TriggerGranularity GetGranularity() { return granularity; }
	internal void SetGranularity(Parser.Db2.TriggerGranularity value) { granularity = value; }
	internal bool GetWhenFlag() { return whenFlag; }
	internal void SetWhenFlag(bool value) { whenFlag = value; }

	[Child]
	internal QualifiedName2 TriggerName
	{
		get { return triggerName; }
		set { triggerName = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal QualifiedName2 TableName
	{
		get { return tableName; }
		set { tableName = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal Parser.Db2.Ast.Expression WhenCondition
	{
		get { return whenCondition; }
		set { whenCondition = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal Parser.Db2.Ast.Statement Body
	{
		get { return body; }
		set { body = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal OwnedList<IdentifierExpression> UpdateColumns { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != updateColumns ? updateColumns : (updateColumns = new OwnedList<IdentifierExpression>(this)); } }

	[Child]
	internal OwnedList<TriggerReferencingNode> ExtraClauses { [MethodImpl(MethodImplOptions.AggressiveInlining)] get { return null != extraClauses ? extraClauses : (extraClauses = new OwnedList<TriggerReferencingNode>(this)); } }

	public override string NodeName { get { return StringResolver.GetString(-322514734); } }

	/// <summary>
	/// The walk order is trigger name, table name, condition, body, then update columns and extra
	/// clauses. Timing, event, granularity and both flags are never visited.
	/// </summary>
	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != TriggerName) visitor.Visit(TriggerName);
		if (null != TableName) visitor.Visit(TableName);
		if (null != WhenCondition) visitor.Visit(WhenCondition);
		if (null != Body) visitor.Visit(Body);
		if (null != UpdateColumns) foreach (var item in UpdateColumns) if (null != item) visitor.Visit(item);
		if (null != ExtraClauses) foreach (var item in ExtraClauses) if (null != item) visitor.Visit(item);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class IndexItem : Parser.Base.AstNode
{
	private Parser.Db2.IndexItemType itemType;
	private Parser.Db2.IndexColumnOrderingType ordering;
	private Parser.Db2.Ast.Expression keyExpression;

	public IndexItem(Parser.Base.TextRange textRange) : base(textRange) { }

	/// <summary>
	/// Wraps the converted key expression as the only element of the Omni expression array. The
	/// result is built from the key expression alone, and KeyExpression must be set because it is
	/// dereferenced directly.
	/// </summary>
	public Parser.Omni.Ast.DescendableExpression ToOmniDescendable()
	{
		var node = new Parser.Omni.Ast.DescendableExpression(TextRange);
		node.Expressions = new Parser.Omni.Ast.Expression[] { KeyExpression.AsOmniExpression() };
		return node;
	}

	internal Parser.Db2.IndexItemType GetItemType() { return itemType; }
	internal void SetItemType(Parser.Db2.IndexItemType value) { itemType = value; }
	internal Parser.Db2.IndexColumnOrderingType GetOrdering() { return ordering; }
	internal void SetOrdering(Parser.Db2.IndexColumnOrderingType value) { ordering = value; }

	[Child]
	internal Parser.Db2.Ast.Expression KeyExpression
	{
		get { return keyExpression; }
		set { keyExpression = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322514456); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != KeyExpression) visitor.Visit(KeyExpression);

		base.AcceptChildren(ref visitor);
	}
}

/// <summary>
/// Declares only a constructor and a node name; everything else is inherited from
/// Db2BinaryExpression.
/// </summary>
internal sealed class AscendingIndexItem : Db2BinaryExpression
{
	public AscendingIndexItem(Parser.Base.TextRange textRange) : base(textRange) { }

	public override string NodeName { get { return StringResolver.GetString(-322516808); } }
}

internal sealed class OrganizeByClause2 : Parser.Base.AstNode
{
	private Parser.Db2.OrganizeByType organizeType;
	private OwnedList<ColumnListNode> columns;

	/// <summary>
	/// The column list is created here through the private setter, so GetColumns never returns null
	/// for a node built by this constructor. Callers can add to the list but cannot replace it.
	/// </summary>
	internal OrganizeByClause2(Parser.Base.TextRange textRange) : base(textRange) { SetColumns(new OwnedList<ColumnListNode>(this)); }

	internal Parser.Db2.OrganizeByType GetOrganizeType() { return organizeType; }
	internal void SetOrganizeType(Parser.Db2.OrganizeByType value) { organizeType = value; }

	internal OwnedList<ColumnListNode> GetColumns()
	{
		return columns;
	}

	private void SetColumns(OwnedList<ColumnListNode> value)
	{
		columns = value;
	}

	public override string NodeName { get { return StringResolver.GetString(-322516337); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// Columns are reached through GetColumns rather than a [Child] property, and null entries
		// in the list are skipped.
		if (null != GetColumns()) foreach (var item in GetColumns()) if (null != item) visitor.Visit(item);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class BetweenPredicate2 : Parser.Base.AstNode
{
	private QuotedStringLiteral testExpression;
	private NamedNode3 operatorNode;
	private QuotedStringLiteral upperExpression;

	public BetweenPredicate2(Parser.Base.TextRange textRange) : base(textRange) { }

	[Child]
	internal QuotedStringLiteral TestExpression
	{
		get { return testExpression; }
		set { testExpression = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal NamedNode3 Operator
	{
		get { return operatorNode; }
		set { operatorNode = value; if (null != value) value.SetParentNode(this); }
	}

	[Child]
	internal QuotedStringLiteral UpperExpression
	{
		get { return upperExpression; }
		set { upperExpression = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322550540); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// The visit order is the test expression, then the operator, then the upper expression.
		if (null != TestExpression) visitor.Visit(TestExpression);
		if (null != Operator) visitor.Visit(Operator);
		if (null != UpperExpression) visitor.Visit(UpperExpression);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class PlainNode : Parser.Base.AstNode
{
	/// <summary>
	/// Carries nothing beyond its text range and node name, and it does not override
	/// AcceptChildren.
	/// </summary>
	public PlainNode(Parser.Base.TextRange textRange) : base(textRange) { }

	public override string NodeName { get { return StringResolver.GetString(-322556541); } }
}

internal sealed class PlainStatement : Parser.TSQL.Base.Ast.Statement
{
	public PlainStatement(Parser.Base.TextRange textRange) : base(textRange) { }

	public override string NodeName { get { return StringResolver.GetString(-322531607); } }
}

/// <summary>
/// The range type is a plain setting that is never visited, while the single WindowFrameExtent
/// bound is a visited child.
/// </summary>
internal sealed class RowRangeClause : Parser.Base.AstNode
{
	private Parser.TSQL.Base.RowRangeClauseType rangeType;
	private WindowFrameExtent boundValue;

	public RowRangeClause(Parser.Base.TextRange textRange) : base(textRange) { }

	internal Parser.TSQL.Base.RowRangeClauseType GetRangeType() { return rangeType; }
	internal void SetRangeType(Parser.TSQL.Base.RowRangeClauseType value) { rangeType = value; }

	[Child]
	internal WindowFrameExtent BoundValue
	{
		get { return boundValue; }
		set { boundValue = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322562873); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != BoundValue) visitor.Visit(BoundValue);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class TruncateStatement2 : Parser.Db2.Ast.Statement
{
	private Parser.Db2.TruncateStorageType storageType;
	private Parser.Db2.TruncateIdentityType identityType;
	private Parser.Db2.TruncateTriggerType triggerType;
	private bool cascadeFlag;
	private QualifiedName2 tableName;

	public TruncateStatement2(Parser.Base.TextRange textRange) : base(textRange) { }

	/// <summary>
	/// The result carries this node's text range and the converted table name. TableName must be
	/// set, because it is dereferenced directly.
	/// </summary>
	internal Parser.Omni.Ast.TruncateStatement ToOmniTruncate()
	{
		var node = new Parser.Omni.Ast.TruncateStatement(TextRange);
		node.TableName = TableName.ToOmniFullName();
		return node;
	}

	internal Parser.Db2.TruncateStorageType GetStorageType() { return storageType; }
	internal void SetStorageType(Parser.Db2.TruncateStorageType value) { storageType = value; }
	internal Parser.Db2.TruncateIdentityType GetIdentityType() { return identityType; }
	internal void SetIdentityType(Parser.Db2.TruncateIdentityType value) { identityType = value; }
	internal Parser.Db2.TruncateTriggerType GetTriggerType() { return triggerType; }
	internal void SetTriggerType(Parser.Db2.TruncateTriggerType value) { triggerType = value; }
	internal bool GetCascadeFlag() { return cascadeFlag; }
	internal void SetCascadeFlag(bool value) { cascadeFlag = value; }

	[Child]
	internal QualifiedName2 TableName
	{
		get { return tableName; }
		set { tableName = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322518025); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != TableName) visitor.Visit(TableName);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class SingleExpressionNode3 : Parser.Base.AstNode
{
	private QuotedStringLiteral expression;

	public SingleExpressionNode3(Parser.Base.TextRange textRange) : base(textRange) { }

	[Child]
	internal QuotedStringLiteral Expression
	{
		get { return expression; }
		set { expression = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322558861); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		if (null != Expression) visitor.Visit(Expression);

		base.AcceptChildren(ref visitor);
	}
}

internal sealed class WhereClauseNode : Parser.Base.AstNode
{
	private Parser.Db2.Ast.Expression condition;

	/// <summary>
	/// Chains to the text-range constructor first and then converts the Omni expression. Assigning
	/// Condition makes the converted expression a child of this node. omniClause must not be null,
	/// because its members are read before anything else.
	/// </summary>
	internal WhereClauseNode(Parser.Omni.Ast.WhereClause omniClause) : this(omniClause.TextRange)
	{
		Condition = Parser.Db2.Ast.Expression.FromOmniExpression(omniClause.Expression);
	}

	public WhereClauseNode(Parser.Base.TextRange textRange) : base(textRange) { }

	internal Parser.Omni.Ast.WhereClause ToOmniWhereClause()
	{
		var node = new Parser.Omni.Ast.WhereClause(TextRange);
		// A missing condition gives an Omni clause with a null expression instead of throwing.
		// This means a node built only with a text range still converts.
		node.Expression = Condition?.AsOmniExpression();
		// The clause type is always Expression, whatever the condition holds.
		node.Type = Parser.Omni.WhereType.Expression;
		return node;
	}

	[Child]
	internal Parser.Db2.Ast.Expression Condition
	{
		get { return condition; }
		set { condition = value; if (null != value) value.SetParentNode(this); }
	}

	public override string NodeName { get { return StringResolver.GetString(-322518280); } }

	public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
	{
		// The condition is the only child visited here, and it is visited only when set.
		if (null != Condition) visitor.Visit(Condition);

		base.AcceptChildren(ref visitor);
	}
}
