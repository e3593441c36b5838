/*
 * Holds a boolean switch and one fully qualified target name. Only the target is a child: it gets
 * this node as its parent and is visited. The flag is plain state, read and written through
 * GetIsEnabled and SetIsEnabled.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class OptionStatement4 : Statement
{
    private bool isEnabled;
    private FullyQualifiedNameNode target;

    internal bool GetIsEnabled() => isEnabled;
    internal void SetIsEnabled(bool value) => isEnabled = value;

    [Child]
    internal FullyQualifiedNameNode Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322537373);

    public OptionStatement4(TextRange range) : base(range)
    {
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (target != null)
            visitor.Visit(target);
        base.AcceptChildren(ref visitor);
    }
}
