/*
 * A name with an optional argument name: Body, then Fallback.
 */
using Parser.Base;

/// <summary>
/// Either name may be null, since Fallback can be set without Body and the walk handles any mix.
/// </summary>
internal sealed class BodyPairNode : AstNode
{
    private SimpleName _body;
    private SimpleName _fallback;

    public BodyPairNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName Fallback
    {
        get => _fallback;
        // Setting a name also makes this node its parent.
        set { _fallback = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(BodyPairNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Body always reaches the visitor before Fallback, and the base children come after both.
        if (Body != null) visitor.Visit(Body);
        if (Fallback != null) visitor.Visit(Fallback);
        base.AcceptChildren(ref visitor);
    }
}
