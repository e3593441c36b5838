/*
 * A T-SQL INSERT statement. The parsers read it in this order: Source (TOP), the target, which is
 * either TableName (target type Object) or With, a rowset function (target type RowsetFunction),
 * Return (table hints), Columns, Select (the OUTPUT clause), then one source: Values rows, Top (a
 * query), Where (an EXECUTE) or DEFAULT VALUES (HasOutput); then Output (FOR clause) and
 * OptionClause. Target holds a leading WITH of common tables. The printer writes the children in
 * that order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Statement = Parser.TSQL.Base.Ast.Statement;

/// <summary>
/// Holds each part of one parsed INSERT as an optional child slot or a lazily created owned list,
/// plus two plain settings, the target kind and a flag, outside the child tree. It implements
/// IDataModifier, the marker shared by the statements that touch rows. Each child setter links a
/// non-null node to this statement as parent, and both lists are created on first read with this
/// statement as owner. AcceptChildren visits Target first, then the remaining slots in the order
/// the parsers read them, skipping unset slots and null list entries, and ends with the base
/// statement's children.
/// </summary>
internal sealed class InsertStatement : Statement, IDataModifier
{
    /// <summary>
    /// The parser sets this together with TableName or With; the node stores it separately from
    /// whichever child is actually assigned.
    /// </summary>
    private InsertTargetType _insertTargetType;
    private bool _hasOutput;
    private ListNode _target;
    private ToggleOptionNode _source;
    private FullyQualifiedNameNode _tableName;
    private RowsetFunctionNode _with;
    private ElementListNode _return;
    /// <summary>
    /// Columns and Values stay null until they are first read through their properties;
    /// AcceptChildren tests the fields, so visiting an INSERT with no column list or no VALUES rows
    /// creates neither list.
    /// </summary>
    private OwnedList<FullyQualifiedNameNode> _columns;
    private MultiListNode _select;
    private OwnedList<OwnedEntriesNode> _values;
    private SelectStatement _top;
    private ExecuteAsStatement _where;
    private ForClauseNode _output;
    private OptionClause _optionClause;

    public InsertStatement(TextRange textRange) : base(textRange)
    {
    }

    internal InsertTargetType GetInsertTargetType() => _insertTargetType;

    internal void SetInsertTargetType(InsertTargetType value) => _insertTargetType = value;

    /// <summary>True for DEFAULT VALUES, which stores no source node.</summary>
    internal bool GetHasOutput() => _hasOutput;

    /// <summary>
    /// DEFAULT VALUES leaves no child, so this flag is its only trace in the tree, and a visitor
    /// that walks children alone never sees it.
    /// </summary>
    internal void SetHasOutput(bool value) => _hasOutput = value;

    /// <summary>
    /// This is visited before every other child, so a visitor meets the leading WITH before the
    /// target and source.
    /// </summary>
    [Child]
    internal ListNode Target
    {
        get => _target;
        // Assigning null empties the slot without clearing the parent link of the node it held.
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ToggleOptionNode Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode TableName
    {
        get => _tableName;
        set { _tableName = value; value?.SetParentNode(this); }
    }

    [Child]
    internal RowsetFunctionNode With
    {
        get => _with;
        set { _with = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ElementListNode Return
    {
        get => _return;
        set { _return = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _columns ??= new OwnedList<FullyQualifiedNameNode>(this);
    }

    [Child]
    internal MultiListNode Select
    {
        get => _select;
        set { _select = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<OwnedEntriesNode> Values
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _values ??= new OwnedList<OwnedEntriesNode>(this);
    }

    [Child]
    internal SelectStatement Top
    {
        get => _top;
        set { _top = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ExecuteAsStatement Where
    {
        get => _where;
        set { _where = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ForClauseNode Output
    {
        get => _output;
        set { _output = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OptionClause OptionClause
    {
        get => _optionClause;
        set { _optionClause = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(InsertStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Source != null)
            visitor.Visit(Source);
        if (TableName != null)
            visitor.Visit(TableName);
        if (With != null)
            visitor.Visit(With);
        if (Return != null)
            visitor.Visit(Return);
        if (_columns != null)
        {
            foreach (var column in _columns)
            {
                // Null entries in either list are skipped, not visited.
                if (column != null)
                    visitor.Visit(column);
            }
        }
        if (Select != null)
            visitor.Visit(Select);
        if (_values != null)
        {
            foreach (var row in _values)
            {
                if (row != null)
                    visitor.Visit(row);
            }
        }
        // Values rows, Top and Where are each checked on their own, so if more than one were set,
        // all of them would be visited in this order.
        if (Top != null)
            visitor.Visit(Top);
        if (Where != null)
            visitor.Visit(Where);
        if (Output != null)
            visitor.Visit(Output);
        if (OptionClause != null)
            visitor.Visit(OptionClause);
        base.AcceptChildren(ref visitor);
    }
}
