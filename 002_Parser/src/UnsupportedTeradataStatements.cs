/*
 * Defines syntax-tree nodes for several dialect statements and clauses. Every child property
 * setter attaches the new child to this node as its parent, and each owned list is created on
 * first read with this node as owner. AcceptChildren visits single children in declaration order,
 * then list items while skipping null entries, and finally calls the base class.
 * TeradataInsertStatement and CloseCursorStatement convert themselves to shared Omni model nodes,
 * and GroupByStatement converts both to and from an Omni group-by clause.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Util.Extensions;

/// <summary>
/// Holds an INSERT parse result. The flag fields are plain values behind get/set methods; they are
/// not child nodes and are never visited.
/// </summary>
internal sealed class TeradataInsertStatement : Parser.Teradata.Ast.Statement
{
    #region Properties

    private bool _explainEnabled;
    private bool _explainVerbose;
    private Parser.Teradata.ExplainStatistics _explainStatistics;
    private bool _statisticsEnabled;
    private bool _summaryOnly;
    private bool _noWait;
    private bool _locking;
    private bool _indexOnly;
    private OwnedList<IdentifierNode>? _insertColumnList;
    private OwnedList<Parser.Teradata.Ast.Expression>? _valueExpressionList;
    private OwnedList<QualifiedNameExpression>? _tableSourceList;
    private QualifiedNameExpression? _tableSource;
    private SubqueryExpression? _querySourceNode;
    private Parser.Teradata.Ast.Expression? _unsupportedExpression;
    private NamedNodeBase? _targetTableAlias;
    private IdentifierNode? _sourceAliasNode;
    private NamedNodeBase? _sourceAliasListNode;
    private Parser.Teradata.Ast.Statement? _explainedStatementNode;
    private NamedNodeBase? _trailingAliasNode;

    /// <summary>
    /// The explain flags here decide whether ToOmniInsert throws; the other flags are stored but
    /// not read by this class.
    /// </summary>
    internal bool GetExplainEnabled() => _explainEnabled;
    internal void SetExplainEnabled(bool value) => _explainEnabled = value;

    internal bool GetExplainVerbose() => _explainVerbose;
    internal void SetExplainVerbose(bool value) => _explainVerbose = value;

    internal Parser.Teradata.ExplainStatistics GetExplainStatistics() => _explainStatistics;
    internal void SetExplainStatistics(Parser.Teradata.ExplainStatistics value) => _explainStatistics = value;

    internal bool GetStatisticsEnabled() => _statisticsEnabled;
    internal void SetStatisticsEnabled(bool value) => _statisticsEnabled = value;

    internal bool GetSummaryOnly() => _summaryOnly;
    internal void SetSummaryOnly(bool value) => _summaryOnly = value;

    internal bool GetNoWait() => _noWait;
    internal void SetNoWait(bool value) => _noWait = value;

    internal bool GetLocking() => _locking;
    internal void SetLocking(bool value) => _locking = value;

    internal bool GetIndexOnly() => _indexOnly;
    internal void SetIndexOnly(bool value) => _indexOnly = value;

    /// <summary>
    /// Assigning a child sets this node as its parent; the previously held child, if any, is not
    /// touched. A null assignment clears the field without other effect.
    /// </summary>
    [Child]
    internal QualifiedNameExpression? TableSource
    {
        get => _tableSource;
        set
        {
            _tableSource = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SubqueryExpression? QuerySourceNode
    {
        get => _querySourceNode;
        set
        {
            _querySourceNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Teradata.Ast.Expression? UnsupportedExpression
    {
        get => _unsupportedExpression;
        set
        {
            _unsupportedExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NamedNodeBase? TargetTableAlias
    {
        get => _targetTableAlias;
        set
        {
            _targetTableAlias = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode? SourceAliasNode
    {
        get => _sourceAliasNode;
        set
        {
            _sourceAliasNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NamedNodeBase? SourceAliasListNode
    {
        get => _sourceAliasListNode;
        set
        {
            _sourceAliasListNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Parser.Teradata.Ast.Statement? ExplainedStatementNode
    {
        get => _explainedStatementNode;
        set
        {
            _explainedStatementNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NamedNodeBase? TrailingAliasNode
    {
        get => _trailingAliasNode;
        set
        {
            _trailingAliasNode = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Column names
    /// </summary>
    [Child]
    internal OwnedList<IdentifierNode> InsertColumnList
    {
        // The getter never returns null. The first read allocates an empty list owned by this
        // node, so even visiting an empty statement creates it.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _insertColumnList ??= new OwnedList<IdentifierNode>(this);
    }

    /// <summary>
    /// Values
    /// </summary>
    [Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> ValueExpressionList
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _valueExpressionList ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);
    }

    [Child]
    internal OwnedList<QualifiedNameExpression> TableSourceList
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _tableSourceList ??= new OwnedList<QualifiedNameExpression>(this);
    }

    #endregion

    public TeradataInsertStatement(Parser.Base.TextRange textRange) : base(textRange) { }
    /// <summary>
    /// Throws when explain or verbose explain is set or an unsupported expression was parsed. Other
    /// flags, aliases, the explained statement and TableSourceList are not carried into the result.
    /// </summary>
    internal Parser.Omni.Ast.Insert ToOmniInsert()
    {
        if (GetExplainEnabled() || UnsupportedExpression != null || GetExplainVerbose())
        {
            throw new NotImplementedException("IsUpsert == true || Target != null || Weight != null || KeepFirstSpecification != null || RankingAssignment != null || Source != null || SalePriceBand != null is not supported yet!");
        }

        // Column identifiers are converted in list order to full names carrying only an object
        // part.
        Parser.Omni.Ast.FullName[] names = InsertColumnList.Select(ToFullName).ToArray();

        // A subquery source takes precedence: when both a subquery and value expressions are
        // present, the values are dropped. TableSource is dereferenced with the null-forgiving
        // operator, so it must be set before conversion.
        if (QuerySourceNode != null)
        {
            return new (TextRange)
                   {
                       Type      = Parser.Omni.InsertType.Query,
                       TableName = TableSource!.ToOmniFullName(),
                       Columns   = names,
                       Select = new Parser.Omni.Ast.Select(QuerySourceNode.TextRange){ Subquery = QuerySourceNode.BuildSubquery() }
                   };
        }

        // Otherwise all value expressions form a single row in a one-item value list, using this
        // statement's text range. An empty ValueExpressionList gives a row with no values.
        return new (TextRange)
               {
                   Type      = Parser.Omni.InsertType.Values,
                   TableName = TableSource!.ToOmniFullName(),
                   Columns   = names,
                   Values = new (TextRange)
                            {
                                Type = Parser.Omni.ValuesClauseType.ValueList,
                                Items = new []
                                        {
                                            new Parser.Omni.Ast.ValuesItem(TextRange)
                                            {
                                                // Each value expression is converted through
                                                // AsOmniExpression in list order, so row positions
                                                // match the column list positions.
                                                ValueExpressions = ValueExpressionList.Select(a => a.AsOmniExpression()).ToArray()
                                            }
                                        }
                            }
               };
    }

    /// <summary>
    /// Wraps one identifier as a full name with only Obj set and with the identifier's own text
    /// range, so positions point at the column token.
    /// </summary>
    private static Parser.Omni.Ast.FullName ToFullName(IdentifierNode a)
        => new (a.TextRange) { Obj = a.ToOmniIdentifier() };

    public override string NodeName => "Teradata INSERT Statement";

    /// <summary>
    /// Visiting order is single children, then the column list, value list and table source list,
    /// then base children. Visitors that collect nodes see them in this order, not in source text
    /// order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableSource != null)
            visitor.Visit(TableSource);

        if (QuerySourceNode != null)
            visitor.Visit(QuerySourceNode);

        if (UnsupportedExpression != null)
            visitor.Visit(UnsupportedExpression);

        if (TargetTableAlias != null)
            visitor.Visit(TargetTableAlias);

        if (SourceAliasNode != null)
            visitor.Visit(SourceAliasNode);

        if (SourceAliasListNode != null)
            visitor.Visit(SourceAliasListNode);

        if (ExplainedStatementNode != null)
            visitor.Visit(ExplainedStatementNode);

        if (TrailingAliasNode != null)
            visitor.Visit(TrailingAliasNode);

        // Reading InsertColumnList creates the list if it was never created, so this branch is
        // always entered and an empty list simply yields nothing.
        if (InsertColumnList != null)
        {
            foreach (IdentifierNode column in InsertColumnList)
            {
                if (column != null)
                    visitor.Visit(column);
            }
        }

        if (ValueExpressionList != null)
        {
            foreach (Parser.Teradata.Ast.Expression expression in ValueExpressionList)
            {
                if (expression != null)
                    visitor.Visit(expression);
            }
        }

        if (TableSourceList != null)
        {
            foreach (QualifiedNameExpression tableSource in TableSourceList)
            {
                if (tableSource != null)
                    visitor.Visit(tableSource);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds one priority item. The item type is a plain value that is not visited, while contract,
/// service, priority value and option are child nodes visited in that order.
/// </summary>
internal sealed class BrokerPriorityStatement : AstNode
{
    private Parser.TSQL.Base.AlterBrokerPriorityItemType _priorityItemType;
    private SimpleName? _contractName;
    private SimpleName? _serviceName;
    private QuotedStringLiteral? _priorityValue;
    private NumericLiteral? _priorityOption;

    internal Parser.TSQL.Base.AlterBrokerPriorityItemType GetPriorityItemType() => _priorityItemType;
    internal void SetPriorityItemType(Parser.TSQL.Base.AlterBrokerPriorityItemType value) => _priorityItemType = value;

    /// <summary>
    /// Same parent-attaching setter pattern as the other child properties; each of these four slots
    /// is independent and may stay null.
    /// </summary>
    [Child]
    internal SimpleName? ContractName
    {
        get => _contractName;
        set
        {
            _contractName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName? ServiceName
    {
        get => _serviceName;
        set
        {
            _serviceName = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QuotedStringLiteral? PriorityValue
    {
        get => _priorityValue;
        set
        {
            _priorityValue = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal NumericLiteral? PriorityOption
    {
        get => _priorityOption;
        set
        {
            _priorityOption = value;
            value?.SetParentNode(this);
        }
    }

    public BrokerPriorityStatement(Parser.Base.TextRange textRange) : base(textRange) { }
    public override string NodeName => "Teradata Transaction Alter (SET) Statement Item";
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ContractName != null)
            visitor.Visit(ContractName);
        if (ServiceName != null)
            visitor.Visit(ServiceName);
        if (PriorityValue != null)
            visitor.Visit(PriorityValue);
        if (PriorityOption != null)
            visitor.Visit(PriorityOption);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds a target name, a source name and a list of DatabaseOptionNode items. The target and source
/// are visited before the list items.
/// </summary>
internal sealed class CopyIntoStatement : Parser.TSQL.Base.Ast.Statement
{
    #region Properties

    private OwnedList<DatabaseOptionNode>? _copyColumnList;
    private FullyQualifiedNameNode? _copyTargetNode;
    private SimpleName? _copySourceNode;

    [Child]
    internal FullyQualifiedNameNode? CopyTargetNode
    {
        get => _copyTargetNode;
        set
        {
            _copyTargetNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? CopySourceNode
    {
        get => _copySourceNode;
        set
        {
            _copySourceNode = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<DatabaseOptionNode> CopyColumnList
    {
        // Created lazily with this node as owner, so the getter never returns null.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _copyColumnList ??= new OwnedList<DatabaseOptionNode>(this);
    }

    #endregion

    public CopyIntoStatement(Parser.Base.TextRange textRange) : base(textRange) { }
    public override string NodeName => "Teradata WaitForProcess Statement";
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CopyTargetNode != null)
            visitor.Visit(CopyTargetNode);

        if (CopySourceNode != null)
            visitor.Visit(CopySourceNode);

        if (CopyColumnList != null)
        {
            foreach (DatabaseOptionNode argument in CopyColumnList)
            {
                if (argument != null)
                    visitor.Visit(argument);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Option node whose value may be a string literal, a numeric literal or a name, any of which may
/// be null. The option type field is plain data and is not visited.
/// </summary>
internal sealed class CopyIntoOption : AstNode
{
    private Parser.TSQL.FabricWarehouse.CopyIntoOptionType _optionType;
    private QuotedStringLiteral? _optionName;
    private NumericLiteral? _optionValue;
    private SimpleName? _optionExpression;

    internal Parser.TSQL.FabricWarehouse.CopyIntoOptionType GetOptionType() => _optionType;
    internal void SetOptionType(Parser.TSQL.FabricWarehouse.CopyIntoOptionType value) => _optionType = value;

    [Child]
    internal QuotedStringLiteral? OptionName
    {
        get => _optionName;
        set
        {
            _optionName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral? OptionValue
    {
        get => _optionValue;
        set
        {
            _optionValue = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? OptionExpression
    {
        get => _optionExpression;
        set
        {
            _optionExpression = value;
            value?.SetParentNode(this);
        }
    }

    public CopyIntoOption(Parser.Base.TextRange textRange) : base(textRange) { }

    public override string NodeName => "Copy Into Option";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OptionName != null)
            visitor.Visit(OptionName);

        if (OptionValue != null)
            visitor.Visit(OptionValue);

        if (OptionExpression != null)
            visitor.Visit(OptionExpression);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Immutable value type whose generated equality compares all four members, using the target node's
/// own Equals. Either bound may be null.
/// </summary>
internal sealed record BoundedRange(SimpleName Target, int Position, long? LowerBound, long? UpperBound);

/// <summary>
/// Holds a cursor name for a CLOSE statement; the name is its only child.
/// </summary>
internal sealed class CloseCursorStatement : Parser.Db2.Ast.Statement
{
    private QualifiedName2? _cursorNameNode;

    [Child]
    internal QualifiedName2? CursorNameNode
    {
        get => _cursorNameNode;
        set
        {
            _cursorNameNode = value;
            value?.SetParentNode(this);
        }
    }

    public CloseCursorStatement(Parser.Base.TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Requires CursorNameNode to be set. The Omni node gets only the name's object part as a
    /// string, so any qualifier is not carried over.
    /// </summary>
    internal Parser.Omni.Ast.CloseCursor ToOmniCloseCursor()
        => new (TextRange) { CursorName = CursorNameNode!.Object.ToOmniIdentifier() };
        
    public override string NodeName => "Omni's CLOSE CURSOR Statement";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (CursorNameNode != null)
            visitor.Visit(CursorNameNode);

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Group-by clause node that can be built from an Omni group-by clause and converted back to one.
/// </summary>
internal sealed class GroupByStatement : AstNode
{
    private OwnedList<GroupByItemNode>? _groupByItemList;

    /// <summary>
    /// Chains to the text-range constructor first, then converts each Omni item into a new
    /// GroupByItemNode and adds them in order through the owned list.
    /// </summary>
    internal GroupByStatement(Parser.Omni.Ast.GroupByClause a) : this(a.TextRange)
    {
        GroupByItemList.AddRange(a.Items.Select(b => new GroupByItemNode(b)));
    }

    public GroupByStatement(Parser.Base.TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Rebuilds the Omni clause from the current items each time it is called, so edits to
    /// GroupByItemList are reflected and item order survives a round trip through the constructor
    /// above.
    /// </summary>
    internal Parser.Omni.Ast.GroupByClause ToOmniGroupBy() 
        => new (TextRange)
           {
                Items = GroupByItemList.Select(a => a.ToOmniGroupByItem()).ToArray(),
           };
        
    public override string NodeName => "Omni GROUP BY clause";

    [Child]
    internal OwnedList<GroupByItemNode> GroupByItemList
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _groupByItemList ??= new OwnedList<GroupByItemNode>(this);
    }
    
    /// <summary>
    /// Visits each non-null item in list order, then the base children. Reading GroupByItemList
    /// here creates an empty list if none existed.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (GroupByItemList != null)
        {
            foreach (GroupByItemNode? g in GroupByItemList)
            {
                if (g != null)
                    visitor.Visit(g);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
