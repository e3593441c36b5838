/*
 * Tree node holding two lists, identifiers first and WithOptionClause entries second, both created
 * on first read with this node as owner. AcceptChildren visits every non-null entry of the first
 * list before any entry of the second, then the base class's children.
 */
using Parser.Base;
internal sealed class DualListNode : AstNode
{
    private OwnedList<IdentifierExpression> _firstList;
    private OwnedList<WithOptionClause> _secondList;
    public DualListNode(TextRange range) : base(range)
    {
    }
    [Child]
    internal OwnedList<IdentifierExpression> FirstList => _firstList ??= new(this);
    [Child]
    internal OwnedList<WithOptionClause> SecondList => _secondList ??= new(this);
    public override string NodeName => StringResolver.GetString(-322518444);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstList != null)
        {
            foreach (var child in FirstList)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        if (SecondList != null)
        {
            foreach (var child in SecondList)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
