/*
 * A Teradata CREATE ORDERING: the type it orders, the ordering kind, the MAP/SPECIFIC routine that does it and its arguments.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class RoutineOrderingStatement : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// These two flags and the three kinds below are plain fields, not children, so visitors never
    /// see them; each stays at its type's default (false or the enum's zero value) until its setter
    /// runs.
    /// </summary>
    private bool _isOrdered;
    private bool _isRecursive;
    private OrderingKind _orderingKind;
    private ByKind _byKind;
    private RoutineKind _routineKind;
    private QualifiedNameExpression _target;
    private QualifiedNameExpression _source;
    private QualifiedNameExpression _condition;
    /// <summary>
    /// This stays null until the Expressions property is first read.
    /// </summary>
    private OwnedList<Parser.Teradata.Ast.Expression> _expressions;

    public RoutineOrderingStatement(TextRange range) : base(range)
    {
    }

    internal bool GetIsOrdered() => _isOrdered;

    internal void SetIsOrdered(bool value) => _isOrdered = value;

    internal bool GetIsRecursive() => _isRecursive;

    internal void SetIsRecursive(bool value) => _isRecursive = value;

    internal OrderingKind GetOrderingKind() => _orderingKind;

    internal void SetOrderingKind(OrderingKind value) => _orderingKind = value;

    internal ByKind GetByKind() => _byKind;

    internal void SetByKind(ByKind value) => _byKind = value;

    internal RoutineKind GetRoutineKind() => _routineKind;

    internal void SetRoutineKind(RoutineKind value) => _routineKind = value;

    /// <summary>
    /// Target, Source and Condition share one setter pattern: a non-null value gets this node as
    /// its parent, and null only clears the slot.
    /// </summary>
    [Child]
    internal QualifiedNameExpression Target
    {
        get => _target;
        set
        {
            _target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression Source
    {
        get => _source;
        set
        {
            _source = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression Condition
    {
        get => _condition;
        set
        {
            _condition = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The list is built lazily with this node as owner, so callers can add to it without a null
    /// check.
    /// </summary>
    [Child]
    internal OwnedList<Parser.Teradata.Ast.Expression> Expressions => _expressions ??= new OwnedList<Parser.Teradata.Ast.Expression>(this);

    public override string NodeName => nameof(RoutineOrderingStatement);

    /// <summary>
    /// The visit order is Target, Source, Condition, then the expressions in list order, with null
    /// entries skipped, and the base class's children last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Source != null)
            visitor.Visit(Source);
        if (Condition != null)
            visitor.Visit(Condition);
        // Reading the property here allocates an empty list if none existed, so visiting a node
        // without expressions still sets _expressions.
        foreach (var item in Expressions)
            if (item != null)
                visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
