/*
 * DBCC: the command kind (DbccType) and the clause of that command in the one slot it fills
 * (Argument, Option, Command, Target, ...); the WITH flags and options go to the slots the
 * command's clause parser names.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.Base;

/// <summary>
/// Nothing in this class checks that only one clause slot is filled. Any combination of the slots
/// may be set, and AcceptChildren visits whichever are non-null.
/// </summary>
internal sealed class DbccStatement2 : Statement
{
    /// <summary>
    /// The command kind is plain data: it is not a child and is never visited. It is only read and
    /// written through GetDbccType and SetDbccType.
    /// </summary>
    private DbccType _dbccType;
    /// <summary>
    /// Each slot holds a distinct node class, and that type decides at compile time which clause
    /// shape can go into the slot.
    /// </summary>
    private SingleChildNode _argument;
    private ChildAndListNode _option;
    private CheckConstraintsStatement _command;
    private ChildAndListNode _target;
    private ListedNode _parameter;
    private RangeNode3 _setting;
    private ColumnListClause _flag;
    private TriplePartNode _table;
    private RangeClause _secondaryIndex;
    private ThreeChildNode _column;
    private PlaceholderNode8 _result;
    private WrapperNode2 _trace;
    private EmptyNode5 _row;
    private CommonTableBlock _schema;
    private ListWrapperNode _database;
    private FourPartNode2 _check;
    private PairNode9 _repair;
    private ChildWrapperNode2 _report;
    private ConditionPairNode _summary;
    private EmptyNode7 _limit;
    private OperandPairNode2 _filter;
    private ArgumentListNode _sort;
    private PairedListNode _group;
    private BinaryExpressionNode _securityTarget;
    /// <summary>
    /// SecurityFilter is typed as AstNode, like Status, so any node kind fits here; the other slots
    /// each restrict the node class.
    /// </summary>
    private AstNode _securityFilter;
    private ExpressionListNode8 _securityRole;
    private ArgumentListNode3 _securityPredicate;
    private ChildListNode3 _securityAction;
    private ConditionalListNode _securityPolicy;
    private EmptyNode4 _securityOptions;
    private AstNode _status;

    public DbccStatement2(TextRange textRange) : base(textRange)
    {
    }

    internal DbccType GetDbccType() => _dbccType;

    internal void SetDbccType(DbccType value) => _dbccType = value;

    [Child]
    internal SingleChildNode Argument
    {
        get => _argument;
        // Every setter below follows this pattern: store the node, then make this statement its
        // parent. Assigning null empties the slot without touching any node.
        set { _argument = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ChildAndListNode Option
    {
        get => _option;
        set { _option = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// Command holds a CheckConstraintsStatement, a statement nested under this one. Once assigned,
    /// its parent is this DBCC node.
    /// </summary>
    [Child]
    internal CheckConstraintsStatement Command
    {
        get => _command;
        set { _command = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ChildAndListNode Target
    {
        get => _target;
        // Target has the same node type as Option (ChildAndListNode), so the type alone does not
        // tell the two clauses apart; the slot does.
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ListedNode Parameter
    {
        get => _parameter;
        set { _parameter = value; value?.SetParentNode(this); }
    }

    [Child]
    internal RangeNode3 Setting
    {
        get => _setting;
        set { _setting = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ColumnListClause Flag
    {
        get => _flag;
        set { _flag = value; value?.SetParentNode(this); }
    }

    [Child]
    internal TriplePartNode Table
    {
        get => _table;
        set { _table = value; value?.SetParentNode(this); }
    }

    [Child]
    internal RangeClause SecondaryIndex
    {
        get => _secondaryIndex;
        // SecondaryIndex takes a RangeClause, while Setting takes a RangeNode3; the two are
        // separate types.
        set { _secondaryIndex = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ThreeChildNode Column
    {
        get => _column;
        set { _column = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PlaceholderNode8 Result
    {
        get => _result;
        set { _result = value; value?.SetParentNode(this); }
    }

    [Child]
    internal WrapperNode2 Trace
    {
        get => _trace;
        set { _trace = value; value?.SetParentNode(this); }
    }

    [Child]
    internal EmptyNode5 Row
    {
        get => _row;
        set { _row = value; value?.SetParentNode(this); }
    }

    [Child]
    internal CommonTableBlock Schema
    {
        get => _schema;
        set { _schema = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ListWrapperNode Database
    {
        get => _database;
        // Database wraps a list node (ListWrapperNode), but it is still a single child here and
        // not an OwnedList, so it is visited once as one node.
        set { _database = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FourPartNode2 Check
    {
        get => _check;
        set { _check = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairNode9 Repair
    {
        get => _repair;
        set { _repair = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ChildWrapperNode2 Report
    {
        get => _report;
        set { _report = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ConditionPairNode Summary
    {
        get => _summary;
        set { _summary = value; value?.SetParentNode(this); }
    }

    [Child]
    internal EmptyNode7 Limit
    {
        get => _limit;
        set { _limit = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OperandPairNode2 Filter
    {
        get => _filter;
        set { _filter = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ArgumentListNode Sort
    {
        get => _sort;
        set { _sort = value; value?.SetParentNode(this); }
    }

    [Child]
    internal PairedListNode Group
    {
        get => _group;
        set { _group = value; value?.SetParentNode(this); }
    }

    [Child]
    internal BinaryExpressionNode SecurityTarget
    {
        get => _securityTarget;
        // The Security slots start here and run through SecurityOptions; they are set and visited
        // like every other slot, in the order they are declared.
        set { _securityTarget = value; value?.SetParentNode(this); }
    }

    [Child]
    internal AstNode SecurityFilter
    {
        get => _securityFilter;
        set { _securityFilter = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ExpressionListNode8 SecurityRole
    {
        get => _securityRole;
        set { _securityRole = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ArgumentListNode3 SecurityPredicate
    {
        get => _securityPredicate;
        set { _securityPredicate = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ChildListNode3 SecurityAction
    {
        get => _securityAction;
        set { _securityAction = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ConditionalListNode SecurityPolicy
    {
        get => _securityPolicy;
        set { _securityPolicy = value; value?.SetParentNode(this); }
    }

    [Child]
    internal EmptyNode4 SecurityOptions
    {
        get => _securityOptions;
        set { _securityOptions = value; value?.SetParentNode(this); }
    }

    [Child]
    internal AstNode Status
    {
        get => _status;
        // Status is the last slot and, like SecurityFilter, accepts any AstNode.
        set { _status = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// NodeName comes from nameof, so renaming the class also changes the name that is reported.
    /// </summary>
    public override string NodeName => nameof(DbccStatement2);

    /// <summary>
    /// Children are visited in the fixed order the slots are declared, not in the order their text
    /// appears in the source.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Empty slots are skipped. For example, with only Table and Repair set, the visitor sees
        // Table, then Repair, then the base children.
        if (Argument != null) visitor.Visit(Argument);
        if (Option != null) visitor.Visit(Option);
        if (Command != null) visitor.Visit(Command);
        if (Target != null) visitor.Visit(Target);
        if (Parameter != null) visitor.Visit(Parameter);
        if (Setting != null) visitor.Visit(Setting);
        if (Flag != null) visitor.Visit(Flag);
        if (Table != null) visitor.Visit(Table);
        if (SecondaryIndex != null) visitor.Visit(SecondaryIndex);
        if (Column != null) visitor.Visit(Column);
        if (Result != null) visitor.Visit(Result);
        if (Trace != null) visitor.Visit(Trace);
        if (Row != null) visitor.Visit(Row);
        if (Schema != null) visitor.Visit(Schema);
        if (Database != null) visitor.Visit(Database);
        if (Check != null) visitor.Visit(Check);
        if (Repair != null) visitor.Visit(Repair);
        if (Report != null) visitor.Visit(Report);
        if (Summary != null) visitor.Visit(Summary);
        if (Limit != null) visitor.Visit(Limit);
        if (Filter != null) visitor.Visit(Filter);
        if (Sort != null) visitor.Visit(Sort);
        if (Group != null) visitor.Visit(Group);
        // The security slots are visited after Group and before Status, matching their order of
        // declaration.
        if (SecurityTarget != null) visitor.Visit(SecurityTarget);
        if (SecurityFilter != null) visitor.Visit(SecurityFilter);
        if (SecurityRole != null) visitor.Visit(SecurityRole);
        if (SecurityPredicate != null) visitor.Visit(SecurityPredicate);
        if (SecurityAction != null) visitor.Visit(SecurityAction);
        if (SecurityPolicy != null) visitor.Visit(SecurityPolicy);
        if (SecurityOptions != null) visitor.Visit(SecurityOptions);
        if (Status != null) visitor.Visit(Status);
        // The base class's children always come after every clause slot.
        base.AcceptChildren(ref visitor);
    }
}
