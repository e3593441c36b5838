/*
 * Statement node whose children are three simple names, a quoted string, a numeric literal and an
 * owned list of broker priority statements. Single children are parented by their setters, and the
 * Branches list is created on first read with this node as owner. AcceptChildren visits Left,
 * Right, Condition, Limit and Modifier when present, then each non-null branch in list order.
 */
#pragma warning disable nullable

internal sealed class BrokerStatement : global::Parser.TSQL.Base.Ast.Statement
{
    private global::Parser.Base.OwnedList<global::BrokerPriorityStatement> _branches;
    private global::SimpleName _left;
    private global::SimpleName _right;
    private global::SimpleName _condition;
    private global::QuotedStringLiteral _limit;
    private global::NumericLiteral _modifier;

    public BrokerStatement(global::Parser.Base.TextRange textRange) : base(textRange) { }

    [global::Parser.Base.Child]
    internal global::SimpleName Left
    {
        get => _left;
        set { _left = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::SimpleName Right
    {
        get => _right;
        set { _right = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::SimpleName Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QuotedStringLiteral Limit
    {
        get => _limit;
        set { _limit = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::NumericLiteral Modifier
    {
        get => _modifier;
        set { _modifier = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::BrokerPriorityStatement> Branches
    {
        // Because the getter creates the list on demand, a statement with no branches still
        // allocates one once AcceptChildren or any other reader touches Branches.
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _branches ??= new global::Parser.Base.OwnedList<global::BrokerPriorityStatement>(this);
    }

    public override string NodeName => global::StringResolver.GetString(-322550687);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);
        if (Condition != null)
            visitor.Visit(Condition);
        if (Limit != null)
            visitor.Visit(Limit);
        if (Modifier != null)
            visitor.Visit(Modifier);
        // Branches come after all five single children in the visit, and null entries in the list
        // are skipped.
        if (Branches != null)
            foreach (var item in Branches)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
