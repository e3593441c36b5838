/// <summary>
/// Holds parsed parts of SQL statements as tree nodes, with their children kept in private fields
/// behind [Child] properties. A child setter first stores the value and then, when the value is not
/// null, calls SetParentNode(this), so that the child's parent is this node. List children are
/// OwnedList objects built on first read with the node passed as owner. AcceptChildren passes each
/// non-null single child to the visitor in a set order, then each non-null list element in list
/// order, and ends with the base call. Enum and bool settings live in plain fields behind accessor
/// methods and are never visited.
/// </summary>
internal sealed class ExpressionPairNode4 : Parser.Base.AstNode
{
    private RealLiteral2 first;

    private RealLiteral2 second;

    /// <summary>
    /// Sets only the source span; every child starts null until the parser assigns it.
    /// </summary>
    internal ExpressionPairNode4(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal RealLiteral2 First
    {
        get
        {
            return first;
        }
        set
        {
            // The value is stored before it is linked, so the field and the parent link agree by
            // the time the setter returns; a null value only clears the field and makes no parent
            // call.
            first = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal RealLiteral2 Second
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

    public override string NodeName => StringResolver.GetString(-322553406);

    /// <summary>
    /// Visits First before Second; with First null and Second set, only Second reaches the visitor
    /// before the base call runs.
    /// </summary>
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

        // The base call comes last, so whatever the base class walks is reached after this node's
        // own children.
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Node for a user-creation statement: two enum settings plus five optional child nodes, of which
/// only the children take part in a visit.
/// </summary>
internal sealed class CreateUserNode : Parser.Base.AstNode
{
    private Parser.TSQL.Base.LanguageType languageType;

    private Parser.TSQL.Base.CreateUserOptionType createUserOptionType;

    private SimpleName principal;

    private OnOffOptionNode options;

    private SimpleName password;

    private QuotedStringLiteral role;

    private NamedNode3 defaultLanguage;

    public CreateUserNode(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// The language and option kinds are plain values, not children; they are read through these
    /// accessors and never passed to a visitor.
    /// </summary>
    internal Parser.TSQL.Base.LanguageType GetLanguageType()
    {
        return languageType;
    }

    internal void SetLanguageType(Parser.TSQL.Base.LanguageType value)
    {
        languageType = value;
    }

    internal Parser.TSQL.Base.CreateUserOptionType GetCreateUserOptionType()
    {
        return createUserOptionType;
    }

    internal void SetCreateUserOptionType(Parser.TSQL.Base.CreateUserOptionType value)
    {
        createUserOptionType = value;
    }

    [Parser.Base.Child]
    internal SimpleName Principal
    {
        get
        {
            return principal;
        }
        set
        {
            principal = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OnOffOptionNode Options
    {
        get
        {
            return options;
        }
        set
        {
            options = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SimpleName Password
    {
        get
        {
            return password;
        }
        set
        {
            password = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral Role
    {
        get
        {
            return role;
        }
        set
        {
            role = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal NamedNode3 DefaultLanguage
    {
        get
        {
            return defaultLanguage;
        }
        set
        {
            defaultLanguage = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322553989);

    /// <summary>
    /// Children go out in the order Principal, Options, Password, Role, DefaultLanguage; for a node
    /// with only Principal and Role set, the visitor sees Principal, then Role, then the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
        {
            visitor.Visit(Principal);
        }

        if (Options != null)
        {
            visitor.Visit(Options);
        }

        if (Password != null)
        {
            visitor.Visit(Password);
        }

        if (Role != null)
        {
            visitor.Visit(Role);
        }

        if (DefaultLanguage != null)
        {
            visitor.Visit(DefaultLanguage);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Execute-as clause: ExecuteAsType is a plain value and Principal holds a quoted literal; when
/// Principal is null the visit goes straight to the base call.
/// </summary>
internal sealed class ExecuteAsClause : Parser.Base.AstNode
{
    private Parser.TSQL.Base.ExecuteAsType executeAsType;

    private QuotedStringLiteral principal;

    public ExecuteAsClause(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal Parser.TSQL.Base.ExecuteAsType GetExecuteAsType()
    {
        return executeAsType;
    }

    internal void SetExecuteAsType(Parser.TSQL.Base.ExecuteAsType value)
    {
        executeAsType = value;
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral Principal
    {
        get
        {
            return principal;
        }
        set
        {
            principal = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322559245);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Principal != null)
        {
            visitor.Visit(Principal);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Static helpers that view memory of one type as another through
/// System.Runtime.CompilerServices.Unsafe; the caller must keep every length and index within the
/// buffer, since these calls do no checking of their own.
/// </summary>
internal sealed class UnsafeMemoryHelpers : System.Object
{
    /// <summary>
    /// Treats the start of the buffer as the first TElement and spans length elements from there;
    /// for a buffer holding four ints and a length of 4, the span covers exactly those four values.
    /// </summary>
    internal static System.ReadOnlySpan<TElement> AsReadOnlySpan<TBuffer, TElement>(in TBuffer buffer, int length)
    {
        // The in parameter is turned into a ref only to build the span; the result is read-only,
        // so the buffer is not written through it.
        return System.Runtime.InteropServices.MemoryMarshal.CreateReadOnlySpan(in System.Runtime.CompilerServices.Unsafe.As<TBuffer, TElement>(ref System.Runtime.CompilerServices.Unsafe.AsRef(in buffer)), length);
    }

    /// <summary>
    /// Returns a writable reference to element index of the buffer viewed as TElement; index 2 with
    /// 4-byte elements lands 8 bytes past the start of the buffer.
    /// </summary>
    internal static ref TElement GetElementRef<TBuffer, TElement>(ref TBuffer buffer, int index)
    {
        return ref System.Runtime.CompilerServices.Unsafe.Add(ref System.Runtime.CompilerServices.Unsafe.As<TBuffer, TElement>(ref buffer), index);
    }

    /// <summary>
    /// Throws SwitchExpressionException carrying value, so the unmatched input is available in the
    /// exception to whoever catches it.
    /// </summary>
    internal static void ThrowSwitchException(System.Object value)
    {
        throw new System.Runtime.CompilerServices.SwitchExpressionException(value);
    }
}

/// <summary>
/// Statement node with two flags, a target name, a source select, a condition list and a list of
/// simple-name options; it also implements AlterableStatement.
/// </summary>
internal sealed class FlaggedStatement5 : Parser.TSQL.Base.Ast.Statement, AlterableStatement
{
    private bool enabled;

    private bool extended;

    private Parser.Base.OwnedList<SimpleName> options;

    private FullyQualifiedNameNode target;

    private SelectStatement source;

    private ExpressionList condition;

    public FlaggedStatement5(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// The enabled flag has public accessors while the extended flag's accessors are internal; both
    /// are bare fields with no effect on the visit.
    /// </summary>
    public bool IsEnabled()
    {
        return enabled;
    }

    public void SetEnabled(bool value)
    {
        enabled = value;
    }

    internal bool IsExtended()
    {
        return extended;
    }

    internal void SetExtended(bool value)
    {
        extended = value;
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode Target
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
    internal SelectStatement Source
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

    [Parser.Base.Child]
    internal ExpressionList Condition
    {
        get
        {
            return condition;
        }
        set
        {
            condition = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<SimpleName> Options
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            // Because the list is created on first read, this getter never returns null; the list
            // is built with this node as owner.
            return options ?? (options = new Parser.Base.OwnedList<SimpleName>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322533282);

    /// <summary>
    /// The order is Target, Source, Condition, then each option; a null Condition is passed over
    /// without affecting the others.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Source != null)
        {
            visitor.Visit(Source);
        }

        if (Condition != null)
        {
            visitor.Visit(Condition);
        }

        // Reading Options here builds an empty list if none existed yet, so a visit leaves the
        // node holding an allocated list.
        if (Options != null)
        {
            foreach (SimpleName item in Options)
            {
                // Null entries in the list are skipped; with options [a, null, b] the visitor sees
                // a and then b.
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
/// Merge node on the Db2 statement base: a target identifier, a string-literal source and an
/// ordered list of PairNode4 clauses.
/// </summary>
internal sealed class MergeStatement7 : Parser.Db2.Ast.Statement
{
    private IdentifierExpression target;

    private StringLiteralNode source;

    private Parser.Base.OwnedList<PairNode4> clauses;

    public MergeStatement7(Parser.Base.TextRange textRange)
        : base(textRange)
    {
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
    internal StringLiteralNode Source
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

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<PairNode4> Clauses
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return clauses ?? (clauses = new Parser.Base.OwnedList<PairNode4>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322514877);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Source != null)
        {
            visitor.Visit(Source);
        }

        // Clauses are visited after Target and Source, in list order, so a visitor sees them in
        // the order they were added.
        if (Clauses != null)
        {
            foreach (PairNode4 item in Clauses)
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
/// AlterQueueType is a plain value; the queue name, a QueueAlterStatement target and a list of
/// QueueSettingsNode entries are the children.
/// </summary>
internal sealed class AlterQueueStatement : Parser.TSQL.Base.Ast.Statement
{
    private Parser.TSQL.Base.AlterQueueType alterQueueType;

    private SimpleName queueName;

    private QueueAlterStatement target;

    private Parser.Base.OwnedList<QueueSettingsNode> queueOptions;

    public AlterQueueStatement(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal Parser.TSQL.Base.AlterQueueType GetAlterQueueType()
    {
        return alterQueueType;
    }

    internal void SetAlterQueueType(Parser.TSQL.Base.AlterQueueType value)
    {
        alterQueueType = value;
    }

    [Parser.Base.Child]
    internal SimpleName QueueName
    {
        get
        {
            return queueName;
        }
        set
        {
            queueName = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QueueAlterStatement Target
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
    internal Parser.Base.OwnedList<QueueSettingsNode> QueueOptions
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return queueOptions ?? (queueOptions = new Parser.Base.OwnedList<QueueSettingsNode>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322552891);

    /// <summary>
    /// QueueName is visited first, then Target, then the settings in list order; a node with only
    /// settings visits just those before the base call.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (QueueName != null)
        {
            visitor.Visit(QueueName);
        }

        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (QueueOptions != null)
        {
            foreach (QueueSettingsNode item in QueueOptions)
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
/// Statement holding a target simple name and a list of RangeNode2 values.
/// </summary>
internal sealed class ValuesStatement : Parser.TSQL.Base.Ast.Statement
{
    private Parser.Base.OwnedList<RangeNode2> values;

    private SimpleName target;

    public ValuesStatement(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal SimpleName Target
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
    internal Parser.Base.OwnedList<RangeNode2> Values
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return values ?? (values = new Parser.Base.OwnedList<RangeNode2>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322553372);

    /// <summary>
    /// Target goes to the visitor before any value even though the values field is declared first;
    /// declaration order plays no part in the walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Values != null)
        {
            foreach (RangeNode2 item in Values)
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
/// Statement node with a condition name, a DataTypeReference expression, a fallback name and a list
/// of LikePredicate branches.
/// </summary>
internal sealed class CaseStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private Parser.Base.OwnedList<LikePredicate> branches;

    private FullyQualifiedNameNode condition;

    private DataTypeReference expression;

    private FullyQualifiedNameNode fallback;

    public CaseStatement2(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal FullyQualifiedNameNode Condition
    {
        get
        {
            return condition;
        }
        set
        {
            condition = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal DataTypeReference Expression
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
    internal FullyQualifiedNameNode Fallback
    {
        get
        {
            return fallback;
        }
        set
        {
            fallback = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<LikePredicate> Branches
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return branches ?? (branches = new Parser.Base.OwnedList<LikePredicate>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322531797);

    /// <summary>
    /// Branches come last, after Fallback, so a visitor sees Condition, Expression, Fallback and
    /// only then each branch; a visitor that needs the branches before the fallback must collect
    /// them itself.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }

        if (Expression != null)
        {
            visitor.Visit(Expression);
        }

        if (Fallback != null)
        {
            visitor.Visit(Fallback);
        }

        if (Branches != null)
        {
            foreach (LikePredicate item in Branches)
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
/// Pairs a simple name on the left with a SqlExpression on the right; the left side is visited
/// first.
/// </summary>
internal sealed class AssignmentNode6 : Parser.Base.AstNode
{
    private SimpleName left;

    private SqlExpression right;

    public AssignmentNode6(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    [Parser.Base.Child]
    internal SimpleName Left
    {
        get
        {
            return left;
        }
        set
        {
            left = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal SqlExpression Right
    {
        get
        {
            return right;
        }
        set
        {
            right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322543338);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
        {
            visitor.Visit(Left);
        }

        if (Right != null)
        {
            visitor.Visit(Right);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}

/// <summary>
/// Node with two flag fields, optional lower and upper bound expressions, an operand column
/// definition and a list of further column definitions.
/// </summary>
internal sealed class BetweenExpressionNode2 : Parser.Base.AstNode
{
    private bool isLowerBound;

    private bool isUpperBound;

    private Parser.Base.OwnedList<ColumnDefinitionNode3> items;

    private Parser.Teradata.Ast.Expression lowerBound;

    private ColumnDefinitionNode3 operand;

    private Parser.Teradata.Ast.Expression upperBound;

    public BetweenExpressionNode2(Parser.Base.TextRange textRange)
        : base(textRange)
    {
    }

    internal bool IsLowerBound()
    {
        return isLowerBound;
    }

    /// <summary>
    /// SetLowerBound and SetUpperBound change only the bool fields; they do not touch the
    /// LowerBound and UpperBound child nodes.
    /// </summary>
    internal void SetLowerBound(bool value)
    {
        isLowerBound = value;
    }

    internal bool IsUpperBound()
    {
        return isUpperBound;
    }

    internal void SetUpperBound(bool value)
    {
        isUpperBound = value;
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression LowerBound
    {
        get
        {
            return lowerBound;
        }
        set
        {
            lowerBound = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal ColumnDefinitionNode3 Operand
    {
        get
        {
            return operand;
        }
        set
        {
            operand = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression UpperBound
    {
        get
        {
            return upperBound;
        }
        set
        {
            upperBound = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ColumnDefinitionNode3> Items
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return items ?? (items = new Parser.Base.OwnedList<ColumnDefinitionNode3>(this));
        }
    }

    public override string NodeName => StringResolver.GetString(-322543516);

    /// <summary>
    /// The walk runs LowerBound, Operand, UpperBound, then each item; with only Operand and two
    /// items set, the visitor gets Operand, the first item and then the second item.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LowerBound != null)
        {
            visitor.Visit(LowerBound);
        }

        if (Operand != null)
        {
            visitor.Visit(Operand);
        }

        if (UpperBound != null)
        {
            visitor.Visit(UpperBound);
        }

        if (Items != null)
        {
            foreach (ColumnDefinitionNode3 item in Items)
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
