/*
 * A statement node with one boolean flag and one optional name child. The flag is only stored and
 * is never visited. Once assigned, the name points back to this node, and AcceptChildren visits it
 * before the base Statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class FlaggedStatement : Statement
{
    private bool flag__;
    private SimpleName _content;

    public FlaggedStatement(TextRange range) : base(range)
    {
    }

    internal bool GetFlag()
    {
        return flag__;
    }

    internal void SetFlag(bool value)
    {
        flag__ = value;
    }

    [Child()]
    internal SimpleName Content
    {
        get => _content;
        set
        {
            _content = value;
            if (value != null) value.SetParentNode(this);
        }
    }

    public override string NodeName
        => StringResolver.GetString(-322559997);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Content != null)
        {
            visitor.Visit(Content);
        }

        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
