/*
 * Four T-SQL statement nodes, each holding optional single children, and in ExecuteStatement2 two
 * owned lists as well. Every single-child setter makes this statement the child's parent. Each
 * list is created lazily with the statement as owner. AcceptChildren visits children in property
 * order and then the base statement's children. FlagStatement2 also carries a plain boolean that
 * is not a child and is never visited.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ExecuteStatement2(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    [Child] internal FullyQualifiedNameNode? Target { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? Source { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal OperandPair? Condition { get => field; set { field = value; value?.SetParentNode(this); } }
    /// <summary>
    /// Reading WhenClauses or Actions, including from AcceptChildren, creates an empty list on
    /// first access, so a walk never meets a null list; entries themselves may be null and are
    /// skipped.
    /// </summary>
    [Child] internal OwnedList<RangeExpressionNode> WhenClauses { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }
    [Child] internal OwnedList<OperandPairNode3> Actions { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }

    public override string NodeName => StringResolver.GetString(-322555274);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        if (Source != null) visitor.Visit(Source);
        if (Condition != null) visitor.Visit(Condition);
        // Every WhenClauses entry is visited before any Actions entry, whatever order they had in
        // the text.
        foreach (var whenClause in WhenClauses)
        {
            if (whenClause != null) visitor.Visit(whenClause);
        }
        foreach (var action in Actions)
        {
            if (action != null) visitor.Visit(action);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class ExpressionStatement3(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    [Child] internal SimpleName? Value { get => field; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322535720);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null) visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class TableSourceClause(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    [Child] internal SimpleName? First { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal SimpleName? Second { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal QueryExpression3? JoinType { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal ListNode3? Condition { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal ItemListNode14? Options { get => field; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322555114);

    /// <summary>
    /// Visits First, Second, JoinType, Condition and Options, then the base children; missing
    /// children are skipped, so a clause with only First set visits a single node.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null) visitor.Visit(First);
        if (Second != null) visitor.Visit(Second);
        if (JoinType != null) visitor.Visit(JoinType);
        if (Condition != null) visitor.Visit(Condition);
        if (Options != null) visitor.Visit(Options);
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class FlagStatement2(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    /// <summary>
    /// Kept outside the child properties, so the flag is read and written only through GetFlag and
    /// SetFlag and plays no part in visiting; it is false until set.
    /// </summary>
    private bool flag;

    internal bool GetFlag() => flag;
    internal void SetFlag(bool value) => flag = value;

    [Child] internal FullyQualifiedNameNode? Target { get => field; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => StringResolver.GetString(-322559709);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null) visitor.Visit(Target);
        base.AcceptChildren(ref visitor);
    }
}
