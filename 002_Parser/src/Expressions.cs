/*
 * Declares four syntax-tree nodes that only hold children and a few plain settings. Every [Child]
 * setter stores the value and, when it is not null, links it back to this node as parent. Every
 * list child is an OwnedList created on first read with this node as owner. AcceptChildren walks
 * the single children in a fixed order, then the list entries, skipping nulls, and finally calls
 * the base class. Plain settings such as the snapshot flag and the two hint types are not
 * children, so no visitor sees them.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ValueNode : AstNode
{
    private SqlExpression value;

    public ValueNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SqlExpression Value
    {
        get
        {
            return value;
        }
        set
        {
            // this.value names the field because the setter's implicit parameter, also called
            // value, hides it. Without the qualifier the assignment would write the parameter to
            // itself and the field would stay null.
            this.value = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322557691);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A ValueNode with no Value set passes only the base class's children to the visitor.
        if (Value is not null)
        {
            visitor.Visit(Value);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class JoinNode : AstNode
{
    /// <summary>
    /// Nullable so that three states can be held: null until SetSnapshot is called, then true or
    /// false. Passing null sets it back to unset.
    /// </summary>
    private bool? snapshot;
    private SimpleName left;
    private DataTypeReference alias;
    private SimpleName right;

    public JoinNode(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Returns the stored flag as is, including null when no value was set.
    /// </summary>
    internal bool? GetSnapshot()
    {
        return snapshot;
    }

    internal void SetSnapshot(bool? value)
    {
        snapshot = value;
    }

    [Child]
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

    [Child]
    internal DataTypeReference Alias
    {
        get
        {
            return alias;
        }
        set
        {
            alias = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Right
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

    public override string NodeName => StringResolver.GetString(-322562715);

    /// <summary>
    /// Children are visited as Left, Alias, Right, each only when set. A node with only Right set
    /// passes just Right to the visitor, followed by the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left is not null)
        {
            visitor.Visit(Left);
        }
        if (Alias is not null)
        {
            visitor.Visit(Alias);
        }
        if (Right is not null)
        {
            visitor.Visit(Right);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class OperandNode2 : AstNode
{
    /// <summary>
    /// Both fields start null; Operand and Expression take different node types and are visited in
    /// that order.
    /// </summary>
    private QualifiedNameExpression operand;
    private Parser.Teradata.Ast.Expression expression;

    internal OperandNode2(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal QualifiedNameExpression Operand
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

    [Child]
    internal Parser.Teradata.Ast.Expression Expression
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

    public override string NodeName => StringResolver.GetString(-322515292);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand is not null)
        {
            visitor.Visit(Operand);
        }
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class QueryOptionsNode2 : AstNode
{
    /// <summary>
    /// Two enum settings held outside the child tree; until set they keep the enum's zero value.
    /// </summary>
    private Parser.TSQL.Base.QueryHintType hintType;
    private Parser.TSQL.Base.OptimizeForType optimizeType;
    /// <summary>
    /// The three list fields stay null until their getters run. Each getter then creates an
    /// OwnedList owned by this node and returns it on every later call.
    /// </summary>
    private OwnedList<AssignmentNode6> hints;
    private OwnedList<QuotedStringLiteral> selectItems;
    private OwnedList<TableHintClause> arguments;
    /// <summary>
    /// Single-child slots, each independent and optional; any mix may be set, and the visitor skips
    /// the ones left null.
    /// </summary>
    private SqlExpression top;
    private SqlExpression offset;
    private SqlExpression limit;
    private SqlExpression fetch;
    private FullyQualifiedNameNode qualifier;
    private NumericLiteral cost;
    private NumericLiteral rows;
    private NumericLiteral budget;
    private QuotedStringLiteral target;

    public QueryOptionsNode2(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// The getters and setters only read and write the field; nothing ties hintType to
    /// optimizeType.
    /// </summary>
    internal Parser.TSQL.Base.QueryHintType GetHintType()
    {
        return hintType;
    }

    internal void SetHintType(Parser.TSQL.Base.QueryHintType value)
    {
        hintType = value;
    }

    internal Parser.TSQL.Base.OptimizeForType GetOptimizeType()
    {
        return optimizeType;
    }

    internal void SetOptimizeType(Parser.TSQL.Base.OptimizeForType value)
    {
        optimizeType = value;
    }

    [Child]
    internal SqlExpression Top
    {
        get
        {
            return top;
        }
        set
        {
            top = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Offset
    {
        get
        {
            return offset;
        }
        set
        {
            offset = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Limit
    {
        get
        {
            return limit;
        }
        set
        {
            limit = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Fetch
    {
        get
        {
            return fetch;
        }
        set
        {
            fetch = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal FullyQualifiedNameNode Qualifier
    {
        get
        {
            return qualifier;
        }
        set
        {
            qualifier = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Cost
    {
        get
        {
            return cost;
        }
        set
        {
            cost = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Rows
    {
        get
        {
            return rows;
        }
        set
        {
            rows = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal NumericLiteral Budget
    {
        get
        {
            return budget;
        }
        set
        {
            budget = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Target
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

    [Child]
    internal OwnedList<AssignmentNode6> Hints
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return hints ??= new OwnedList<AssignmentNode6>(this);
        }
    }

    [Child]
    internal OwnedList<QuotedStringLiteral> SelectItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return selectItems ??= new OwnedList<QuotedStringLiteral>(this);
        }
    }

    [Child]
    internal OwnedList<TableHintClause> Arguments
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return arguments ??= new OwnedList<TableHintClause>(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322542390);

    /// <summary>
    /// Visits the nine single children in the order Top, Offset, Limit, Fetch, Qualifier, Cost,
    /// Rows, Budget, Target. It then visits every non-null entry of Hints, SelectItems and
    /// Arguments, in that order of lists, and the base class last. For example, a node with Limit
    /// and two Hints set yields Limit, hint 1, hint 2.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Top is not null)
        {
            visitor.Visit(Top);
        }
        if (Offset is not null)
        {
            visitor.Visit(Offset);
        }
        if (Limit is not null)
        {
            visitor.Visit(Limit);
        }
        if (Fetch is not null)
        {
            visitor.Visit(Fetch);
        }
        if (Qualifier is not null)
        {
            visitor.Visit(Qualifier);
        }
        if (Cost is not null)
        {
            visitor.Visit(Cost);
        }
        if (Rows is not null)
        {
            visitor.Visit(Rows);
        }
        if (Budget is not null)
        {
            visitor.Visit(Budget);
        }
        if (Target is not null)
        {
            visitor.Visit(Target);
        }
        // Reading Hints, SelectItems or Arguments here creates each empty list if it was never
        // touched, so after one walk all three fields are non-null.
        if (Hints is not null)
        {
            foreach (var child in Hints)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (SelectItems is not null)
        {
            foreach (var child in SelectItems)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        if (Arguments is not null)
        {
            foreach (var child in Arguments)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
