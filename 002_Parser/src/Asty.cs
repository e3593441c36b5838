/// <summary>
/// Stores logging, routine, overflow, period, update-item, key and option clauses, each as typed
/// child nodes alongside plain enum or bool settings that stay outside any walk. Reading a list
/// property never yields null, because the getter builds the OwnedList with this node as owner on
/// first use; adding to it therefore needs no null check. AcceptChildren hands the single children
/// to the visitor in a fixed order, then list items in list order with nulls skipped, and last
/// calls the base class. For WrappedExpressionNode the base class is TypedNodeBase rather than
/// AstNode.
/// </summary>
internal sealed class LoggingNode : Parser.Base.AstNode
{
    private Parser.Teradata.LoggingScope loggingScope;

    private Parser.Base.OwnedList<LoggingClause2> entries;

    public LoggingNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// The logging scope is a plain value outside the walk; only Entries are visited.
    /// </summary>
    internal Parser.Teradata.LoggingScope GetLoggingScope()
    {
        return loggingScope;
    }

    internal void SetLoggingScope(Parser.Teradata.LoggingScope value)
    {
        loggingScope = value;
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<LoggingClause2> Entries
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // The list is created on first read with this node as owner, so callers can add
            // entries without a null check.
            return entries ?? (entries = new Parser.Base.OwnedList<LoggingClause2>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322620293);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // This test is always true once the getter has run, since the getter builds the list; an
        // empty list makes the loop a no-op and the visit reaches only the base call.
        if (Entries != null)
        {
            foreach (LoggingClause2 item in Entries)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Routine characteristics: two bool flags and two enum settings held as plain values, five
/// optional single children and a list of FlaggedTriple options.
/// </summary>
internal sealed class RoutineCharacteristicsNode : Parser.Base.AstNode
{
    /// <summary>
    /// deterministic is a bool while determinism is a separate enum field; the two are set
    /// independently and nothing here keeps them in step.
    /// </summary>
    private bool deterministic;

    private bool nullOnNullInput;

    private Parser.Teradata.Determinism determinism;

    private Parser.Teradata.SqlDataAccess sqlDataAccess;

    private Parser.Base.OwnedList<FlaggedTriple> options;

    private QualifiedNameExpression name;

    private DataTypeNode2 body;

    private QualifiedNameExpression returnType;

    private IdentifierNode language;

    private IdentifierNode sandbox;

    public RoutineCharacteristicsNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal bool IsDeterministic()
    {
        return deterministic;
    }

    internal void SetDeterministic(bool value)
    {
        deterministic = value;
    }

    internal bool IsNullOnNullInput()
    {
        return nullOnNullInput;
    }

    internal void SetNullOnNullInput(bool value)
    {
        nullOnNullInput = value;
    }

    internal Parser.Teradata.Determinism GetDeterminism()
    {
        return determinism;
    }

    internal void SetDeterminism(Parser.Teradata.Determinism value)
    {
        determinism = value;
    }

    internal Parser.Teradata.SqlDataAccess GetSqlDataAccess()
    {
        return sqlDataAccess;
    }

    internal void SetSqlDataAccess(Parser.Teradata.SqlDataAccess value)
    {
        sqlDataAccess = value;
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression Name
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

    [Parser.Base.Child]
    internal DataTypeNode2 Body
    {
        get
        {
            return body;
        }
        set
        {
            body = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QualifiedNameExpression ReturnType
    {
        get
        {
            return returnType;
        }
        set
        {
            returnType = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode Language
    {
        get
        {
            return language;
        }
        set
        {
            language = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode Sandbox
    {
        get
        {
            return sandbox;
        }
        set
        {
            sandbox = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<FlaggedTriple> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return options ?? (options = new Parser.Base.OwnedList<FlaggedTriple>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322621296);

    /// <summary>
    /// The order is Name, Body, ReturnType, Language, Sandbox, then the options; with Name and
    /// Language set plus one option, the visitor gets Name, Language, that option, then the base
    /// walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Body != null)
        {
            visitor.Visit(Body);
        }

        if (ReturnType != null)
        {
            visitor.Visit(ReturnType);
        }

        if (Language != null)
        {
            visitor.Visit(Language);
        }

        if (Sandbox != null)
        {
            visitor.Visit(Sandbox);
        }

        // Each FlaggedTriple option follows the single children; null entries are skipped and the
        // rest keep their list order.
        if (Options != null)
        {
            foreach (FlaggedTriple item in Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Node built on TypedNodeBase rather than AstNode, holding one SimpleName exposed under the name
/// Inner9.
/// </summary>
internal sealed class WrappedExpressionNode : TypedNodeBase
{
    private SimpleName inner;

    public WrappedExpressionNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal SimpleName Inner9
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

    public override string NodeName => StringResolver.GetString(-322511792);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Inner9 != null)
        {
            visitor.Visit(Inner9);
        }

        // The base call runs TypedNodeBase's walk after Inner9, so whatever that class visits
        // comes after this node's child.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Overflow clause: a Db2 OverflowType value, an optional Db2 expression and a list of
/// BetweenExpressionNode options.
/// </summary>
internal sealed class OverflowClauseNode : Parser.Base.AstNode
{
    private Parser.Db2.OverflowType overflowType;

    private Parser.Base.OwnedList<BetweenExpressionNode> options;

    private Parser.Db2.Ast.Expression expression;

    public OverflowClauseNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// The overflow type is kept as a plain value and plays no part in the visit.
    /// </summary>
    internal Parser.Db2.OverflowType GetOverflowType()
    {
        return overflowType;
    }

    internal void SetOverflowType(Parser.Db2.OverflowType value)
    {
        overflowType = value;
    }

    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression Expression
    {
        get
        {
            return expression;
        }
        set
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<BetweenExpressionNode> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // The list is built with this node as owner, so every BetweenExpressionNode added to
            // it belongs to the clause.
            return options ?? (options = new Parser.Base.OwnedList<BetweenExpressionNode>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322515120);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The expression goes before the options; a clause with no expression and two options
        // visits the two options in list order.
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }

        if (Options != null)
        {
            foreach (BetweenExpressionNode item in Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Period definition: the type value plus an ordered list of column identifiers, which are the only
/// children visited.
/// </summary>
internal sealed class PeriodDefinitionNode : Parser.Base.AstNode
{
    private Parser.Db2.PeriodDefinitionType periodDefinitionType;

    private Parser.Base.OwnedList<IdentifierExpression> columns;

    public PeriodDefinitionNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal Parser.Db2.PeriodDefinitionType GetPeriodDefinitionType()
    {
        return periodDefinitionType;
    }

    internal void SetPeriodDefinitionType(Parser.Db2.PeriodDefinitionType value)
    {
        periodDefinitionType = value;
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<IdentifierExpression> Columns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return columns ?? (columns = new Parser.Base.OwnedList<IdentifierExpression>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322515504);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Columns are visited in list order with nulls skipped; for [start, end] the visitor sees
        // start and then end.
        if (Columns != null)
        {
            foreach (IdentifierExpression item in Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Statement with a fully qualified name and a simple name, visited in that order.
/// </summary>
internal sealed class TwoPartStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private FullyQualifiedNameNode first;

    private SimpleName second;

    public TwoPartStatement2(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode First
    {
        get
        {
            return first;
        }
        set
        {
            first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Second
    {
        get
        {
            return second;
        }
        set
        {
            second = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322560310);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }

        if (Second != null)
        {
            visitor.Visit(Second);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// One item of an update's set list: two enum values give the item kind and the assignment
/// operator, and three optional children carry a target, a value name and an expression.
/// </summary>
internal sealed class UpdateSetItemNode : Parser.Base.AstNode
{
    private Parser.TSQL.Base.UpdateSetItemType updateSetItemType;

    /// <summary>
    /// The assignment operator type is set separately from the item type; neither value is checked
    /// against the children that are present.
    /// </summary>
    private Parser.TSQL.Base.AssignmentOperatorType assignmentOperatorType;

    private QueryOptionsNode target;

    private FullyQualifiedNameNode valueNode;

    private SqlExpression expression;

    public UpdateSetItemNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal Parser.TSQL.Base.UpdateSetItemType GetUpdateSetItemType()
    {
        return updateSetItemType;
    }

    internal void SetUpdateSetItemType(Parser.TSQL.Base.UpdateSetItemType value)
    {
        updateSetItemType = value;
    }

    internal Parser.TSQL.Base.AssignmentOperatorType GetAssignmentOperatorType()
    {
        return assignmentOperatorType;
    }

    internal void SetAssignmentOperatorType(Parser.TSQL.Base.AssignmentOperatorType value)
    {
        assignmentOperatorType = value;
    }

    [Parser.Base.Child]
    internal QueryOptionsNode Target
    {
        get
        {
            return target;
        }
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode Value
    {
        get
        {
            return valueNode;
        }
        set
        {
            // Inside this setter, value is the incoming node and valueNode is the stored field;
            // the node is stored and then linked like the other children.
            valueNode = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SqlExpression Expression
    {
        get
        {
            return expression;
        }
        set
        {
            expression = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322518174);

    /// <summary>
    /// Target, Value and Expression are visited in that order; the two enum values never reach the
    /// visitor.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Value != null)
        {
            visitor.Visit(Value);
        }

        if (Expression != null)
        {
            visitor.Visit(Expression);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Foreign key: a list of local column identifiers and a ReferenceConstraint child.
/// </summary>
internal sealed class ForeignKeyNode : Parser.Base.AstNode
{
    private Parser.Base.OwnedList<IdentifierExpression> columns;

    private ReferenceConstraint referencedTable;

    public ForeignKeyNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal ReferenceConstraint ReferencedTable
    {
        get
        {
            return referencedTable;
        }
        set
        {
            referencedTable = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<IdentifierExpression> Columns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // The list is created on first read with this node as owner; the visit reads it and so
            // always finds a list, empty or not.
            return columns ?? (columns = new Parser.Base.OwnedList<IdentifierExpression>(this));
        }
    }

    /// <summary>
    /// The Omni foreign key: the local columns, and the referenced table and columns. The
    /// referential actions are not carried over.
    /// </summary>
    internal Parser.Omni.Ast.ForeignKey AsOmniForeignKey()
        => new Parser.Omni.Ast.ForeignKey(TextRange)
        {
            NotForReplication = false,
            Columns = Columns.Select(x => x.ToOmniIdentifier()).ToArray(),
            References = ReferencedTable == null ? null : new Parser.Omni.Ast.ReferencesClause(ReferencedTable.TextRange)
            {
                ReferencedTable = ReferencedTable.ReferencedTable?.ToOmniFullName(),
                ReferencedColumns = ReferencedTable.Columns.Select(x => x.ToOmniIdentifier()).ToArray()
            }
        };

    public override string NodeName => StringResolver.GetString(-322513720);

    /// <summary>
    /// ReferencedTable is visited before the columns, so a visitor meets the reference first and
    /// the local columns after it, each in list order.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ReferencedTable != null)
        {
            visitor.Visit(ReferencedTable);
        }

        if (Columns != null)
        {
            foreach (IdentifierExpression item in Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Node with a SqlExpression name, a quoted literal value, a simple-name owner and a list of
/// SelectClauseNode options.
/// </summary>
internal sealed class TableOptionsNode5 : Parser.Base.AstNode
{
    private Parser.Base.OwnedList<SelectClauseNode> options;

    private SqlExpression name;

    private QuotedStringLiteral valueLiteral;

    private SimpleName owner;

    public TableOptionsNode5(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal SqlExpression Name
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

    [Parser.Base.Child]
    internal QuotedStringLiteral Value
    {
        get
        {
            return valueLiteral;
        }
        set
        {
            valueLiteral = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Owner
    {
        get
        {
            return owner;
        }
        set
        {
            owner = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<SelectClauseNode> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return options ?? (options = new Parser.Base.OwnedList<SelectClauseNode>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322563854);

    /// <summary>
    /// The visit order is Name, Value, Owner, then the options; a null Value drops out of the
    /// sequence without changing the rest.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (Value != null)
        {
            visitor.Visit(Value);
        }

        if (Owner != null)
        {
            visitor.Visit(Owner);
        }

        if (Options != null)
        {
            foreach (SelectClauseNode item in Options)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Constraint node with a SelectBlockNode reference, an identifier target and a list of column
/// identifiers.
/// </summary>
internal sealed class ConstraintNode4 : Parser.Base.AstNode
{
    private Parser.Base.OwnedList<IdentifierExpression> columns;

    private SelectBlockNode reference;

    private IdentifierExpression target;

    public ConstraintNode4(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal SelectBlockNode Reference
    {
        get
        {
            return reference;
        }
        set
        {
            reference = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal IdentifierExpression Target
    {
        get
        {
            return target;
        }
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<IdentifierExpression> Columns
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return columns ?? (columns = new Parser.Base.OwnedList<IdentifierExpression>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322507672);

    /// <summary>
    /// Reference comes before Target, and both come before the columns; with Target null and
    /// columns [a, b], the visitor gets Reference, a, b, then the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Reference != null)
        {
            visitor.Visit(Reference);
        }

        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Columns != null)
        {
            foreach (IdentifierExpression item in Columns)
            {
                if (item != null)
                {
                    visitor.Visit(item);
                }
            }
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
