/*
 * An aggregate function call: the function name (Left), ALL or DISTINCT (IsAll), the argument
 * (Right) and an optional OVER clause (Modifier).
 */
using Parser.Base;

/// <summary>
/// Holds the name, argument and OVER parts of one call as child nodes, plus a flag kept outside the
/// child tree. Each setter links a non-null value to this node as parent. AcceptChildren visits
/// Left, Right, then Modifier, skipping unset ones.
/// </summary>
internal sealed class ExtendedStatement : TypedNodeBase
{
    private SimpleName _left;
    private SqlExpression _right;
    private FourPartNode _modifier;
    /// <summary>
    /// This is a plain field, not a child, so visitors never reach it; use GetIsAll and SetIsAll.
    /// </summary>
    private bool _isAll;

    public ExtendedStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Left
    {
        get => _left;
        // Assigning null clears the slot but leaves the previous child's parent link as it was.
        set { _left = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Right
    {
        get => _right;
        set { _right = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FourPartNode Modifier
    {
        get => _modifier;
        set { _modifier = value; value?.SetParentNode(this); }
    }

    internal bool GetIsAll() => _isAll;

    internal void SetIsAll(bool value) => _isAll = value;

    public override string NodeName => nameof(ExtendedStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null) visitor.Visit(Left);
        if (Right != null) visitor.Visit(Right);
        if (Modifier != null) visitor.Visit(Modifier);
        base.AcceptChildren(ref visitor);
    }
}
