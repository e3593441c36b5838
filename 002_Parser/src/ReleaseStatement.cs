/*
 * Release statement node carrying a release kind, a forced flag and an optional qualified target
 * name. Only the target is a child: its setter reparents it, and AcceptChildren visits it before
 * the base statement's children. The kind and the flag are plain values reached through their
 * Get/Is and Set methods and are never visited.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;

#nullable enable
internal sealed class ReleaseStatement : Statement
{
    private ReleaseKind releaseKind;
    private bool forced;
    private QualifiedName2 target;
    public ReleaseStatement(TextRange a) : base(a)
    {
    }
    internal ReleaseKind GetReleaseKind()
    {
        return this.releaseKind;
    }
    internal void SetReleaseKind(ReleaseKind a)
    {
        this.releaseKind = a;
    }
    internal bool IsForced()
    {
        return this.forced;
    }
    internal void SetForced(bool a)
    {
        this.forced = a;
    }
    [Child]
    internal QualifiedName2 Target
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
            return StringResolver.GetString(-322515941);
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
