/*
 * Wraps at most one FourPartNode child: the setter makes this node its parent, and AcceptChildren
 * visits the child, when present, before the base class's children.
 */
using Parser.Base;

internal sealed class SingleChildNode4 : TypedNodeBase
{
    public SingleChildNode4(TextRange sourceRange) : base(sourceRange)
    {
    }

    #region Properties

    private FourPartNode child;

    [Child]
    internal FourPartNode Child
    {
        get => child;
        set
        {
            child = value;
            value?.SetParentNode(this);
        }
    }

    #endregion

    public override string NodeName => StringResolver.GetString(-322534542);

    #region Accept methods

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Child != null)
            visitor.Visit(Child);

        base.AcceptChildren(ref visitor);
    }

    #endregion
}
