/*
 * Teradata table operator clause node holding a clause kind, four boolean flags, five single
 * children and five owned lists. The kind and the flags are plain fields with get and set methods
 * and are never visited. The children are parented as they are assigned, and each list is created
 * on first read with this node as owner. AcceptChildren visits Source, Left, Right, Primary and
 * Secondary when present, then the items of Partitions, Orderings, Keys, Aliases and Conditions in
 * that order, skipping null entries.
 */
#pragma warning disable nullable

internal sealed class HintNode : global::Parser.Base.AstNode
{
    /// <summary>
    /// The clause kind is stored as given, and no code here checks it against which children or
    /// lists are filled.
    /// </summary>
    private global::Parser.Teradata.TableOperatorClauseKind tableOperatorClauseKind;
    /// <summary>
    /// Each flag starts false and is set on its own, and no setter changes another flag.
    /// </summary>
    private bool isInner;
    private bool isOuter;
    private bool isLateral;
    private bool isNegated;
    private global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> _partitions;
    private global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> _orderings;
    private global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> _keys;
    private global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> _aliases;
    /// <summary>
    /// Unlike the four Teradata expression lists, Conditions holds ExpressionListNode9 nodes, so
    /// each entry is visited as a single node.
    /// </summary>
    private global::Parser.Base.OwnedList<global::ExpressionListNode9> _conditions;
    private global::SubqueryExpression _source;
    private global::QualifiedNameExpression _left;
    private global::IdentifierNode _right;
    private global::QualifiedNameExpression _primary;
    private global::QualifiedNameExpression _secondary;

    public HintNode(global::Parser.Base.TextRange textRange) : base(textRange) { }

    internal global::Parser.Teradata.TableOperatorClauseKind GetClauseKind() => tableOperatorClauseKind;
    /// <summary>
    /// The setters accept any value without validation, and the last call wins.
    /// </summary>
    internal void SetClauseKind(global::Parser.Teradata.TableOperatorClauseKind value) => tableOperatorClauseKind = value;

    internal bool GetIsInner() => isInner;
    internal void SetIsInner(bool value) => isInner = value;

    internal bool GetIsOuter() => isOuter;
    internal void SetIsOuter(bool value) => isOuter = value;

    internal bool GetIsLateral() => isLateral;
    internal void SetIsLateral(bool value) => isLateral = value;

    internal bool GetIsNegated() => isNegated;
    internal void SetIsNegated(bool value) => isNegated = value;

    /// <summary>
    /// Source is the first child visited, ahead of the name children and all lists.
    /// </summary>
    [global::Parser.Base.Child]
    internal global::SubqueryExpression Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QualifiedNameExpression Left
    {
        get => _left;
        set { _left = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::IdentifierNode Right
    {
        get => _right;
        set { _right = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QualifiedNameExpression Primary
    {
        get => _primary;
        set { _primary = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QualifiedNameExpression Secondary
    {
        get => _secondary;
        set { _secondary = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> Partitions
    {
        // Reading any list property creates it, so AcceptChildren allocates all five lists on the
        // first visit even when the clause uses none of them.
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _partitions ??= new global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression>(this);
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> Orderings
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _orderings ??= new global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression>(this);
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> Keys
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _keys ??= new global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression>(this);
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression> Aliases
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _aliases ??= new global::Parser.Base.OwnedList<global::Parser.Teradata.Ast.Expression>(this);
    }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::ExpressionListNode9> Conditions
    {
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _conditions ??= new global::Parser.Base.OwnedList<global::ExpressionListNode9>(this);
    }

    public override string NodeName => global::StringResolver.GetString(-322623023);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null)
            visitor.Visit(Source);
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);
        if (Primary != null)
            visitor.Visit(Primary);
        if (Secondary != null)
            visitor.Visit(Secondary);
        // The lists are walked one after another, not interleaved, so a visitor sees every
        // partition expression before the first ordering expression.
        if (Partitions != null)
            foreach (var item in Partitions)
                if (item != null)
                    visitor.Visit(item);
        if (Orderings != null)
            foreach (var item in Orderings)
                if (item != null)
                    visitor.Visit(item);
        if (Keys != null)
            foreach (var item in Keys)
                if (item != null)
                    visitor.Visit(item);
        if (Aliases != null)
            foreach (var item in Aliases)
                if (item != null)
                    visitor.Visit(item);
        if (Conditions != null)
            foreach (var item in Conditions)
                if (item != null)
                    visitor.Visit(item);
        // The base class visit runs only after all of this node's own children and list items.
        base.AcceptChildren(ref visitor);
    }
}
