/*
 * A variable name with an optional leading GLOBAL, recorded as Negated.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class NegatableStatement : Statement
{
    private SimpleName _body;
    /// <summary>
    /// True when GLOBAL precedes the name. It is a plain flag behind GetNegated and SetNegated, not
    /// a child node, so visitors never reach it.
    /// </summary>
    private bool _negated;

    public NegatableStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    internal bool GetNegated() => _negated;

    internal void SetNegated(bool value) => _negated = value;

    public override string NodeName => nameof(NegatableStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Only the name is visited, and a missing name is skipped.
        if (Body != null) visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
