/*
 * Table constraint node holding a boolean flag and one simple-name child. The operand setter
 * parents the name to this node. The flag is a plain value that visitors never reach, since
 * AcceptChildren visits only the operand and then the base constraint's children.
 */
using Parser.Base;

#pragma warning disable CS1591

internal sealed class FlaggedNode2 : TableConstraintNode
{
    private bool _flag;

    private SimpleName _operand;

    public FlaggedNode2(TextRange range)
        : base(range)
    {
    }

    internal bool IsFlagged()
    {
        return this._flag;
    }

    internal void SetFlagged(bool value)
    {
        this._flag = value;
    }

    [Child]
    internal SimpleName Operand
    {
        get => this._operand;
        set
        {
            this._operand = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322506766);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Operand != null)
        {
            visitor.Visit(this.Operand);
        }
        base.AcceptChildren(ref visitor);
    }
}
#pragma warning restore CS1591
