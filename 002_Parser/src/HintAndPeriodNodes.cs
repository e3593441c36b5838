/*
 * Defines syntax tree nodes that keep their parsed parts in private fields and expose them through
 * properties marked [Child]. Each single-child setter stores the value and, when it is not null,
 * calls SetParentNode(this), so any child assigned through a property points back to the node that
 * holds it. List children are OwnedList instances created lazily with this node as owner. Enum and
 * Boolean details live outside the child set, behind Get/Set method pairs, and visitors never see
 * them. AcceptChildren hands single children to the visitor first, then every non-null list item
 * in list order, and calls the base implementation last.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Teradata;

/// <summary>
/// Holds a table hint: its kind, one target expression, one source name and three lists. A new
/// instance has every slot empty, and the kind keeps the enum's default until SetTableHintType is
/// called.
/// </summary>
internal sealed class TableHintClause : AstNode
{
    #region 字段
    private TableHintType tableHintType;
    private OwnedList<SimpleName> hintList;
    private OwnedList<SqlExpression> firstItems;

    /// <summary>
    /// FirstItems and SecondItems are separate lists, so FirstItems is always walked before
    /// SecondItems.
    /// </summary>
    private OwnedList<SqlExpression> secondItems;

    private SqlExpression target;

    private SimpleName source;
    #endregion

    public TableHintClause(TextRange range) : base(range)
    {
    }

    internal TableHintType GetTableHintType()
    {
        return this.tableHintType;
    }

    internal void SetTableHintType(TableHintType value)
    {
        this.tableHintType = value;
    }

    [Child]
    internal SqlExpression Target
    {
        get
        {
            return target;
        }
        set
        {
            target = value;
            // Assigning null clears the field and skips the SetParentNode call. Any other value is
            // stored first and then linked to this node.
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Source
    {
        get
        {
            return source;
        }
        set
        {
            source = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The first read creates an empty list owned by this node, so callers can add hints without
    /// checking for null.
    /// </summary>
    [Child]
    internal OwnedList<SimpleName> HintList => this.hintList ??= new OwnedList<SimpleName>(this);

    [Child]
    internal OwnedList<SqlExpression> FirstItems => this.firstItems ??= new OwnedList<SqlExpression>(this);

    [Child]
    internal OwnedList<SqlExpression> SecondItems => this.secondItems ??= new OwnedList<SqlExpression>(this);

    /// <summary>
    /// The display name comes from StringResolver through a numeric key. Each node type in this
    /// file passes its own key.
    /// </summary>
    public override String NodeName => StringResolver.GetString(-322544424);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Target is visited before Source, and both come before any list item. A visitor that
        // depends on order sees the sequence Target, Source, HintList, FirstItems, SecondItems.
        if (Target != null) visitor.Visit(Target);
        if (Source != null) visitor.Visit(Source);

        // Reading each list here goes through its lazy getter. After one walk all three lists
        // exist, and any list that was never filled is empty.
        if (HintList != null)
            foreach (var item in HintList)
                if (item != null) visitor.Visit(item);
        if (FirstItems != null)
            foreach (var item in FirstItems)
                if (item != null) visitor.Visit(item);
        if (SecondItems != null)
            foreach (var item in SecondItems)
                if (item != null) visitor.Visit(item);
        // The base call runs only after every child declared in this class has been visited.
        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Wraps one Teradata expression and is itself a Teradata expression, so it can stand anywhere that
/// type is expected while keeping the wrapped node as its only declared child.
/// </summary>
internal sealed class WrappedExpression : Parser.Teradata.Ast.Expression
{
    private Parser.Teradata.Ast.Expression inner;

    public WrappedExpression(TextRange range) : base(range)
    {
    }


    [Child]
    internal Parser.Teradata.Ast.Expression Inner
    {
        get
        {
            return inner;
        }

        set
        {
            inner = value;
            value?.SetParentNode(this);
        }
    }

    #region override


    public override String NodeName => StringResolver.GetString(-322513948);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A wrapper with no inner expression passes nothing of its own to the visitor and goes
        // straight to the base call.
        if (Inner != null) visitor.Visit(Inner);
        base.AcceptChildren(ref visitor);
    }

    #endregion

}
/// <summary>
/// Holds a qualified name, an optional simple-name value, a list of WrappedNode6 options and three
/// flags. The flags start false and are set only through their setter methods.
/// </summary>
internal sealed class QueryOptionsNode : TypedNodeBase
{
    #region 字段
    private Boolean isEnabled;
    private Boolean isForced;
    private Boolean isDeferred;

    private OwnedList<WrappedNode6> options;

    private FullyQualifiedNameNode name;
    private SimpleName value;
    #endregion

    #region 构造
    public QueryOptionsNode(TextRange range) : base(range)
    {
    }
    #endregion

    internal Boolean GetIsEnabled()
    {
        return this.isEnabled;
    }

    internal void SetIsEnabled(Boolean value)
    {
        this.isEnabled = value;
    }

    internal Boolean GetIsForced()
    {
        return this.isForced;
    }

    internal void SetIsForced(Boolean value)
    {
        this.isForced = value;
    }

    internal Boolean GetIsDeferred()
    {
        return this.isDeferred;
    }

    internal void SetIsDeferred(Boolean value)
    {
        this.isDeferred = value;
    }

    [Child]
    internal FullyQualifiedNameNode Name
    {
        get
        {
            return name;
        }
        set
        {
            name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Value
    {
        get
        {
            return this.value;
        }
        set
        {
            this.value = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<WrappedNode6> Options => this.options ??= new OwnedList<WrappedNode6>(this);

    /// <summary>
    /// Converts the plain string with FullyQualifiedNameNode.CreateFromObject and hands the result
    /// to the overload below, so both overloads build the node the same way.
    /// </summary>
    public static QueryOptionsNode Create(String name, SqlExpression[] aliasList)
    {
        return Create(FullyQualifiedNameNode.CreateFromObject(name), aliasList);
    }

    public static QueryOptionsNode Create(FullyQualifiedNameNode name, SqlExpression[] aliasList)
    {
        // The node gets TextRange.Empty, so it carries no source position. Setting Name in the
        // initializer runs the property setter, which links the name back to this node.
        var reference = new QueryOptionsNode(TextRange.Empty) { Name = name };
        // Each alias is wrapped by WrappedNode6.Create in array order. For example, two aliases
        // give an Options list of two wrappers in the same order. A null array leaves Options
        // uncreated, and an empty one adds nothing. Value and the three flags are never set here.
        if (aliasList != null) reference.Options.AddRange(aliasList.Select(WrappedNode6.Create));
        return reference;
    }

    #region override
    public override String NodeName => StringResolver.GetString(-322513807);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The order is Name, then Value, then each option in list order. The flags take no part in
        // the walk.
        if (Name != null) visitor.Visit(Name);
        if (Value != null) visitor.Visit(Value);
        if (Options != null)
            foreach (var item in Options)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }

    #endregion
}
/// <summary>
/// Statement node for a session change. It holds the session name, an action kind and three lists:
/// added events, removed targets and session options.
/// </summary>
internal sealed class AlterEventSessionStatement : Statement
{
    #region 字段
    private AlterEventSessionType actionType;

    private OwnedList<BoundsNode> addedEvents;

    private OwnedList<AlterEventNode> removedTargets;

    private OwnedList<AlterEventAddDropV2Node> sessionOptions;

    private SimpleName sessionName;
    #endregion

    public AlterEventSessionStatement(TextRange range) : base(range)
    {
    }

    internal AlterEventSessionType GetActionType()
    {
        return this.actionType;
    }

    internal void SetActionType(AlterEventSessionType value)
    {
        this.actionType = value;
    }

    [Child]
    internal SimpleName SessionName
    {
        get
        {
            return sessionName;
        }
        set
        {
            sessionName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<BoundsNode> AddedEvents => this.addedEvents ??= new OwnedList<BoundsNode>(this);

    [Child]
    internal OwnedList<AlterEventNode> RemovedTargets => this.removedTargets ??= new OwnedList<AlterEventNode>(this);

    [Child]
    internal OwnedList<AlterEventAddDropV2Node> SessionOptions => this.sessionOptions ??= new OwnedList<AlterEventAddDropV2Node>(this);

    #region override
    public override String NodeName => StringResolver.GetString(-322553414);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The visit order stays the same whatever action kind was recorded, because AcceptChildren
        // never reads actionType.
        if (SessionName != null) visitor.Visit(SessionName);

        if (AddedEvents != null)
            foreach (var item in AddedEvents)
                if (item != null) visitor.Visit(item);
        if (RemovedTargets != null)
            foreach (var item in RemovedTargets)
                if (item != null) visitor.Visit(item);
        if (SessionOptions != null)
            foreach (var item in SessionOptions)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
    #endregion

}

/// <summary>
/// Holds seven independent expression slots plus a period kind. None of the slots is required, and
/// no code here checks them against periodType.
/// </summary>
internal sealed class SystemTimePeriod : AstNode
{
    #region 字段
    private SystemTimeType periodType;
    private SqlExpression startColumn;
    private SqlExpression endColumn;
    private SqlExpression historyTable;
    private SqlExpression periodStart;
    private SqlExpression periodEnd;
    private SqlExpression periodName;
    private SqlExpression retentionPeriod;
    #endregion

    public SystemTimePeriod(TextRange range) : base(range)
    {
    }

    internal SystemTimeType GetPeriodType()
    {
        return this.periodType;
    }

    internal void SetPeriodType(SystemTimeType value)
    {
        this.periodType = value;
    }

    /// <summary>
    /// 开始字段
    /// </summary>
    [Child]
    internal SqlExpression StartColumn
    {
        // Returns whatever was last assigned, which may be null.
        get
        {
            return startColumn;
        }
        set
        {
            startColumn = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// 结束字段
    /// </summary>
    [Child]
    internal SqlExpression EndColumn
    {
        get
        {
            return endColumn;
        }
        set
        {
            endColumn = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// 历史表指针
    /// </summary>
    [Child]
    internal SqlExpression HistoryTable
    {
        get
        {
            return historyTable;
        }
        set
        {
            historyTable = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression PeriodStart
    {
        get
        {
            return periodStart;
        }
        set
        {
            periodStart = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression PeriodEnd
    {
        get
        {
            return periodEnd;
        }
        set
        {
            periodEnd = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression PeriodName
    {
        get
        {
            return periodName;
        }
        set
        {
            periodName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression RetentionPeriod
    {
        get
        {
            return retentionPeriod;
        }
        set
        {
            retentionPeriod = value;
            value?.SetParentNode(this);
        }
    }

    #region overrride
    public override String NodeName => StringResolver.GetString(-322562413);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Slots are visited in declaration order, and null slots are skipped. For example, a node
        // with only PeriodStart and PeriodEnd set gives exactly two visits, start first and then
        // end.
        if (StartColumn != null) visitor.Visit(StartColumn);
        if (EndColumn != null) visitor.Visit(EndColumn);
        if (HistoryTable != null) visitor.Visit(HistoryTable);
        if (PeriodStart != null) visitor.Visit(PeriodStart);
        if (PeriodEnd != null) visitor.Visit(PeriodEnd);
        if (PeriodName != null) visitor.Visit(PeriodName);
        if (RetentionPeriod != null) visitor.Visit(RetentionPeriod);
        base.AcceptChildren(ref visitor);
    }
    #endregion

}

/// <summary>
/// A list-only node. Its only child state is the PeriodDefinition list, which is created on first
/// read.
/// </summary>
internal sealed class ItemListNode7 : AstNode
{
    #region 字段

    private OwnedList<PeriodDefinition> items;
    #endregion

    #region 构造
    public ItemListNode7(TextRange range) : base(range)
    {
    }
    #endregion

    [Child]
    internal OwnedList<PeriodDefinition> Items => this.items ??= new OwnedList<PeriodDefinition>(this);

    #region override
    public override String NodeName => StringResolver.GetString(-322562393);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Items are visited in the order they were added, and null entries are skipped.
        if (Items != null)
            foreach (var item in Items)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
    #endregion

}
/// <summary>
/// Pairs a filestream option kind with an optional quoted string value. Only the value is a child,
/// so only the value is visited.
/// </summary>
internal sealed class FilestreamOptionNode : AstNode
{
    #region 字段
    private DatabaseFilestreamOptionType optionType;
    private QuotedStringLiteral optionValue;
    #endregion

    #region 构造
    public FilestreamOptionNode(TextRange range) : base(range)
    {
    }
    #endregion

    internal DatabaseFilestreamOptionType GetOptionType()
    {
        return this.optionType;
    }

    internal void SetOptionType(DatabaseFilestreamOptionType value)
    {
        this.optionType = value;
    }

    /// <summary>
    /// 数值指针
    /// </summary>
    [Child]
    internal QuotedStringLiteral OptionValue
    {
        get
        {
            return optionValue;
        }
        set
        {
            // The setter replaces the held literal. A null value leaves the node with only its
            // option kind.
            optionValue = value;
            value?.SetParentNode(this);
        }
    }

    #region override
    public override String NodeName => StringResolver.GetString(-322557533);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OptionValue != null) visitor.Visit(OptionValue);
        base.AcceptChildren(ref visitor);
    }

    #endregion

}
/// <summary>
/// Derives from Statement but holds just two simple names, and visitors reach them left first, then
/// right.
/// </summary>
internal sealed class PairedExpressionNode : Statement
{
    #region 字段
    private SimpleName leftExpression;
    private SimpleName rightExpression;

    #endregion
    #region 构造
    public PairedExpressionNode(TextRange range) : base(range)
    {
    }
    #endregion

    [Child]
    internal SimpleName LeftExpression
    {
        get
        {
            return leftExpression;
        }
        set
        {
            leftExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName RightExpression
    {
        get
        {
            return rightExpression;
        }
        set
        {
            rightExpression = value;
            value?.SetParentNode(this);
        }
    }

    #region override
    public override String NodeName => StringResolver.GetString(-322553873);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LeftExpression != null) visitor.Visit(LeftExpression);
        if (RightExpression != null) visitor.Visit(RightExpression);
        base.AcceptChildren(ref visitor);
    }
    #endregion
}
/// <summary>
/// Holds Db2 expressions together with a distinct flag. The flag is plain data and is never passed
/// to a visitor.
/// </summary>
internal sealed class ExpressionListNode4 : AstNode
{
    #region 字段
    private Boolean isDistinct;

    private OwnedList<Parser.Db2.Ast.Expression> expressions;
    #endregion

    #region 构造
    public ExpressionListNode4(TextRange range) : base(range)
    {
    }
    #endregion

    internal Boolean GetIsDistinct()
    {
        return this.isDistinct;
    }

    internal void SetIsDistinct(Boolean value)
    {
        this.isDistinct = value;
    }

    /// <summary>
    /// 值指针
    /// </summary>
    [Child]
    internal OwnedList<Parser.Db2.Ast.Expression> Expressions => this.expressions ??= new OwnedList<Parser.Db2.Ast.Expression>(this);

    #region override 
    public override String NodeName => StringResolver.GetString(-322518328);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Expressions are visited in list order, with null entries skipped. For example, a list of
        // three with a null in the middle gives two visits.
        if (Expressions != null)
            foreach (var item in Expressions)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
    #endregion
}

/// <summary>
/// Holds a trigger reference: a reference kind, a row-or-table choice and an inline flag as plain
/// data, plus two single identifiers and an identifier list as children.
/// </summary>
internal sealed class TriggerReferenceNode : AstNode
{
    #region 字段
    private TriggerRefKind referenceKind;

    private RowOrTable rowOrTable;
    private Boolean isInline;

    private OwnedList<IdentifierNode> referenceItems;

    private IdentifierNode firstItem;
    private IdentifierNode secondItem;
    #endregion

    public TriggerReferenceNode(TextRange range) : base(range)
    {
    }

    internal TriggerRefKind GetReferenceKind()
    {
        return this.referenceKind;
    }

    internal void SetReferenceKind(TriggerRefKind value)
    {
        this.referenceKind = value;
    }

    internal RowOrTable GetRowOrTable()
    {
        return this.rowOrTable;
    }

    internal void SetRowOrTable(RowOrTable value)
    {
        this.rowOrTable = value;
    }

    internal Boolean GetIsInline()
    {
        return this.isInline;
    }

    internal void SetIsInline(Boolean value)
    {
        this.isInline = value;
    }

    [Child]
    internal IdentifierNode FirstItem
    {
        get
        {
            return firstItem;
        }
        set
        {
            firstItem = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode SecondItem
    {
        get
        {
            return secondItem;
        }
        set
        {
            secondItem = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<IdentifierNode> ReferenceItems => this.referenceItems ??= new OwnedList<IdentifierNode>(this);

    #region override
    public override String NodeName => StringResolver.GetString(-322518066);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // FirstItem and SecondItem are visited before any list item, whichever of them are set.
        if (FirstItem != null) visitor.Visit(FirstItem);
        if (SecondItem != null) visitor.Visit(SecondItem);

        if (ReferenceItems != null)
            foreach (var item in ReferenceItems)
                if (item != null) visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }

    #endregion

}

/// <summary>
/// Base for Db2 expressions that carry a plain name string. Derived types supply the name through
/// the protected constructor.
/// </summary>
internal abstract class NamedExpressionBase : Parser.Db2.Ast.Expression
{
    #region 构造

    protected NamedExpressionBase(String metadataName, TextRange range) : base(range)
    {
        // The constructor routes through SetName, so the name is stored exactly as given, null
        // included, with no check. It can be replaced later by another SetName call.
        SetName(metadataName);
    }
    #endregion

    #region 字段

    /// <summary>
    /// The name is a string, not a child node, so it gets no parent link and is never visited.
    /// </summary>
    private String name;
    #endregion
    internal String GetName() => this.name;

    internal void SetName(String metadataName)
    {
        this.name = metadataName;
    }
}
