/*
 * Kill statement node with a kill option kind and one target expression. The kind is plain state
 * read through GetKillWithType and never visited. The target is reparented when set and visited,
 * when present, before the base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class KillStatement : Statement
{
    /// <summary>
    /// Stays at the enum default until SetKillWithType is called.
    /// </summary>
    private KillWithType killWithType;
    private SqlExpression target;
    public KillStatement(TextRange a) : base(a)
    {
    }
    internal KillWithType GetKillWithType()
    {
        return this.killWithType;
    }
    internal void SetKillWithType(KillWithType a)
    {
        this.killWithType = a;
    }
    [Child]
    internal SqlExpression Target
    {
        set
        {
            this.target = value;
            value?.SetParentNode(this);
        }
        get
        {
            return this.target;
        }
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322560391);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor a)
    {
        if (this.Target != null)
        {
            a.Visit(this.Target);
        }
        base.AcceptChildren<TVisitor>(ref a);
    }
}
