/*
 * A Db2 statement node holding optional target and source identifiers and a list of PairNode4
 * items. The setters attach the assigned nodes as children, and the list is created lazily and
 * owned by this node.
 */
using Parser.Base;

internal sealed class AlterItemsStatement : Parser.Db2.Ast.Statement
{
    private OwnedList<PairNode4>? items;

    private IdentifierExpression? target;

    private IdentifierExpression? source;

    public AlterItemsStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierExpression? Target
    {
        get => target;
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierExpression? Source
    {
        get => source;
        set
        {
            source = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Reading Items creates the empty list on first access.
    /// </summary>
    [Child]
    internal OwnedList<PairNode4> Items => items ??= new OwnedList<PairNode4>(this);

    public override string NodeName => StringResolver.GetString(-322514922);

    /// <summary>
    /// Visits the target, then the source, then each non-null item in list order, and finally the
    /// base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Source != null)
        {
            visitor.Visit(Source);
        }

        foreach (var item in Items)
        {
            if (item != null)
            {
                visitor.Visit(item);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
