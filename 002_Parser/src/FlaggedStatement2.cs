/*
 * Statement node pairing an on/off flag with one body child. The flag is plain state read by
 * IsEnabled, changed by SetEnabled and never visited. The body is reparented when assigned and
 * visited, when present, ahead of the base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class FlaggedStatement2 : Statement
{
    private bool enabled;
    private SimpleName body;
    public FlaggedStatement2(TextRange a) : base(a)
    {
    }
    internal bool IsEnabled()
    {
        return this.enabled;
    }
    internal void SetEnabled(bool a)
    {
        this.enabled = a;
    }
    [Child]
    internal SimpleName Body
    {
        set
        {
            this.body = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.body;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322532061);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Body != null)
        {
            a.Visit(this.Body);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
