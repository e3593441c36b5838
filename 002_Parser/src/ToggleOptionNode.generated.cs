/*
 * Holds an option with two flags and an optional condition expression. Only the condition is a
 * child node, so visitors see it alone, while the flags travel through their Get/Set pairs.
 */
using Parser.Base;

internal sealed class ToggleOptionNode : AstNode
{
    private bool enabled;
    private bool forced;
    private SqlExpression condition;

    public ToggleOptionNode(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetEnabled() => this.enabled;

    internal void SetEnabled(bool value) => this.enabled = value;

    internal bool GetForced() => this.forced;

    internal void SetForced(bool value) => this.forced = value;

    [Child] internal SqlExpression Condition 
    {
        get => this.condition;
        set
        {
            this.condition = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322543860);

    /// <summary>
    /// Without a condition, only the base class's children are visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);

        base.AcceptChildren(ref visitor);
    }
}
