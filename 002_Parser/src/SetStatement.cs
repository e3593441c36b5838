/*
 * Carries every form of a SET statement in one node. It holds five kind values, many optional
 * single children and two child lists. Each single-child setter makes this statement the child's
 * parent, and both lists are built on first read with this statement as their owner.
 * AcceptChildren visits the single children in declaration order, then every Options entry, then
 * every Items entry, skipping nulls, and finally the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

/// <summary>Represents a SQL Set statement for options and values.</summary>
internal class SetStatement : Statement
{
    /// <summary>
    /// The five enum fields are plain values, not children. They never reach a visitor and hold
    /// each enum's zero value until set.
    /// </summary>
    private SetType _setKind;
    private AssignmentOperatorType _assignmentKind;
    private DeadlockPriorityType _deadlockPriority;
    private TransactionIsolation _isolationLevel;
    private DateFormatType _dateFormat;
    private OwnedList<SqlExpression>? _options;
    private OwnedList<SetOnOffOption>? _items;
    /// <summary>
    /// FirstOperand and SecondOperand are separate StatementBlock6 slots, and the walk always
    /// visits FirstOperand before SecondOperand.
    /// </summary>
    private StatementBlock6? _firstOperand;
    private StatementBlock6? _secondOperand;
    private SqlExpression? _ansiNullsOption;
    private FullyQualifiedNameNode? _body;
    /// <summary>
    /// Literal and LanguageLiteral are both SimpleName slots but distinct children, each walked at
    /// its own position, with Literal first.
    /// </summary>
    private SimpleName? _literal;
    private OnOffOptionNode? _target;
    private SqlExpression? _noCountOption;
    private SimpleName? _languageLiteral;
    private SqlExpression? _formatOnlyOption;
    private SqlExpression? _arithAbortOption;
    /// <summary>
    /// Target, IdentityDesignator and VariableDesignator share the OnOffOptionNode type but are
    /// separate slots. The walk meets them at their declaration positions, not as a group.
    /// </summary>
    private OnOffOptionNode? _identityDesignator;
    private SqlExpression? _quotedIdentifierOption;
    private SqlExpression? _concatNullOption;
    private SqlExpression? _statisticsOption;
    private SqlExpression? _showplanOption;
    private SqlExpression? _lockTimeoutOption;
    private OnOffOptionNode? _variableDesignator;
    private SqlExpression? _rowcountOption;

    /// <summary>
    /// A new statement starts with every slot null and every enum at zero, and callers fill it only
    /// through the setters.
    /// </summary>
    public SetStatement(TextRange textRange) : base(textRange) { }

    internal SetType GetSetKind() => _setKind;
    internal void SetSetKind(SetType value) => _setKind = value;

    internal AssignmentOperatorType GetAssignmentKind() => _assignmentKind;
    internal void SetAssignmentKind(AssignmentOperatorType value) => _assignmentKind = value;

    internal DeadlockPriorityType GetDeadlockPriority() => _deadlockPriority;
    internal void SetDeadlockPriority(DeadlockPriorityType value) => _deadlockPriority = value;

    internal TransactionIsolation GetIsolationLevel() => _isolationLevel;
    internal void SetIsolationLevel(TransactionIsolation value) => _isolationLevel = value;

    internal DateFormatType GetDateFormat() => _dateFormat;
    internal void SetDateFormat(DateFormatType value) => _dateFormat = value;

    [Child]
    internal StatementBlock6? FirstOperand
    {
        get => _firstOperand;
        set
        {
            // Assigning null only empties the slot, so the walk then skips it.
            _firstOperand = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal StatementBlock6? SecondOperand
    {
        get => _secondOperand;
        set
        {
            _secondOperand = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The single slots are independent of each other: setting one never clears another. A node can
    /// therefore carry several at once, and all of the non-null ones are walked.
    /// </summary>
    [Child]
    internal SqlExpression? AnsiNullsOption
    {
        get => _ansiNullsOption;
        set
        {
            _ansiNullsOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode? Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? Literal
    {
        get => _literal;
        set
        {
            _literal = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode? Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? NoCountOption
    {
        get => _noCountOption;
        set
        {
            _noCountOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName? LanguageLiteral
    {
        get => _languageLiteral;
        set
        {
            _languageLiteral = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? FormatOnlyOption
    {
        get => _formatOnlyOption;
        set
        {
            _formatOnlyOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? ArithAbortOption
    {
        get => _arithAbortOption;
        set
        {
            _arithAbortOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode? IdentityDesignator
    {
        get => _identityDesignator;
        set
        {
            _identityDesignator = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? QuotedIdentifierOption
    {
        get => _quotedIdentifierOption;
        set
        {
            _quotedIdentifierOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? ConcatNullOption
    {
        get => _concatNullOption;
        set
        {
            _concatNullOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? StatisticsOption
    {
        get => _statisticsOption;
        set
        {
            _statisticsOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? ShowplanOption
    {
        get => _showplanOption;
        set
        {
            _showplanOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? LockTimeoutOption
    {
        get => _lockTimeoutOption;
        set
        {
            _lockTimeoutOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode? VariableDesignator
    {
        get => _variableDesignator;
        set
        {
            _variableDesignator = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? RowcountOption
    {
        get => _rowcountOption;
        set
        {
            _rowcountOption = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Options holds SqlExpression entries and Items holds SetOnOffOption entries. Both are created
    /// on first read with this statement as their owner.
    /// </summary>
    [Child]
    internal OwnedList<SqlExpression> Options
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _options ??= new(this);
    }

    [Child]
    internal OwnedList<SetOnOffOption> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _items ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322515282);

    /// <summary>
    /// Reading Options and Items here forces both lists into existence, so walking a statement that
    /// never had entries still allocates two empty lists. The class is not sealed, so an override
    /// must call this method to keep these children walked.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOperand != null)
            visitor.Visit(FirstOperand);

        if (SecondOperand != null)
            visitor.Visit(SecondOperand);

        if (AnsiNullsOption != null)
            visitor.Visit(AnsiNullsOption);

        if (Body != null)
            visitor.Visit(Body);

        if (Literal != null)
            visitor.Visit(Literal);

        if (Target != null)
            visitor.Visit(Target);

        if (NoCountOption != null)
            visitor.Visit(NoCountOption);

        if (LanguageLiteral != null)
            visitor.Visit(LanguageLiteral);

        if (FormatOnlyOption != null)
            visitor.Visit(FormatOnlyOption);

        if (ArithAbortOption != null)
            visitor.Visit(ArithAbortOption);

        if (IdentityDesignator != null)
            visitor.Visit(IdentityDesignator);

        if (QuotedIdentifierOption != null)
            visitor.Visit(QuotedIdentifierOption);

        if (ConcatNullOption != null)
            visitor.Visit(ConcatNullOption);

        if (StatisticsOption != null)
            visitor.Visit(StatisticsOption);

        if (ShowplanOption != null)
            visitor.Visit(ShowplanOption);

        if (LockTimeoutOption != null)
            visitor.Visit(LockTimeoutOption);

        // VariableDesignator is visited after LockTimeoutOption and before RowcountOption,
        // following field order rather than child type.
        if (VariableDesignator != null)
            visitor.Visit(VariableDesignator);

        if (RowcountOption != null)
            visitor.Visit(RowcountOption);

        // Null entries in either list are skipped rather than passed to the visitor.
        foreach (SqlExpression option in Options)
        {
            if (option != null)
                visitor.Visit(option);
        }

        foreach (SetOnOffOption item in Items)
        {
            if (item != null)
                visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
