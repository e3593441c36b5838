/*
 * CREATE / ALTER TRIGGER: the trigger name, what it is ON (OnType, with the table or view in
 * Options), its WITH options (Conditions), FOR | AFTER | INSTEAD OF (TriggerType, IsInsteadOf),
 * the events (Columns), WITH APPEND (IsAppend), the external name parts (Table, Body, Schedule)
 * and the body statements.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;

/// <summary>
/// Stores a trigger definition as child nodes plus four scalar flags. Each node setter stores the
/// value and, when it is not null, makes this statement its parent; the two lists are created,
/// owned by this statement, on first read. The flags sit in plain fields behind Get/Set methods, so
/// no visitor sees them. AcceptChildren walks a fixed order: name, ON target, options, events, the
/// three external name parts, body statements, and lastly the base node.
/// </summary>
internal sealed class TriggerStatement2 : Statement
{
    private FullyQualifiedNameNode _name;
    private FullyQualifiedNameNode _options;
    /// <summary>
    /// These four values are not AST nodes: they are reached only through the Get/Set methods below
    /// and are never visited.
    /// </summary>
    private TriggerOnType _onType;
    private TriggerType _triggerType;
    private bool _isInsteadOf;
    private bool _isAppend;
    private OwnedList<TriggerOptions> _conditions;
    private OwnedList<TriggerEvent2> _columns;
    private SimpleName _table;
    private SimpleName _body;
    private SimpleName _schedule;
    private OwnedList<Statement> _statements;

    public TriggerStatement2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Name
    {
        get => _name;
        // Setting null empties the slot without calling SetParentNode; a non-null value is made a
        // child of this statement.
        set { _name = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode Options
    {
        get => _options;
        set { _options = value; value?.SetParentNode(this); }
    }

    internal TriggerOnType GetOnType() => _onType;

    internal void SetOnType(TriggerOnType value) => _onType = value;

    internal TriggerType GetTriggerType() => _triggerType;

    internal void SetTriggerType(TriggerType value) => _triggerType = value;

    internal bool GetIsInsteadOf() => _isInsteadOf;

    internal void SetIsInsteadOf(bool value) => _isInsteadOf = value;

    internal bool GetIsAppend() => _isAppend;

    internal void SetIsAppend(bool value) => _isAppend = value;

    /// <summary>
    /// Created on first access with this statement as owner, so the property never returns null.
    /// </summary>
    [Child]
    internal OwnedList<TriggerOptions> Conditions => _conditions ??= new OwnedList<TriggerOptions>(this);

    [Child]
    internal OwnedList<TriggerEvent2> Columns => _columns ??= new OwnedList<TriggerEvent2>(this);

    [Child]
    internal SimpleName Table
    {
        get => _table;
        set { _table = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Schedule
    {
        get => _schedule;
        set { _schedule = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<Statement> Statements => _statements ??= new OwnedList<Statement>(this);

    public override string NodeName => nameof(TriggerStatement2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null) visitor.Visit(Name);
        if (Options != null) visitor.Visit(Options);
        // Reads the backing fields rather than the properties, so walking a trigger with no
        // options, events or body creates no empty lists.
        if (_conditions != null)
            foreach (var item in _conditions)
                if (item != null) visitor.Visit(item);
        if (_columns != null)
            foreach (var item in _columns)
                if (item != null) visitor.Visit(item);
        if (Table != null) visitor.Visit(Table);
        if (Body != null) visitor.Visit(Body);
        if (Schedule != null) visitor.Visit(Schedule);
        if (_statements != null)
            foreach (var item in _statements)
                if (item != null) visitor.Visit(item);
        // Base children are visited only after all of this node's own children.
        base.AcceptChildren(ref visitor);
    }
}
