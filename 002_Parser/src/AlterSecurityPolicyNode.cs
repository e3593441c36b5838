/*
 * T-SQL node for one clause of an ALTER SECURITY POLICY statement (UpdateStatement.SetClauses): an
 * ADD, ALTER or DROP of a filter or block predicate, whose target and predicate sit in Item.
 */
using Parser.Base;

internal sealed class AlterSecurityPolicyNode : AstNode
{
    private CreateSecurityPolicyNode? _item;

    public AlterSecurityPolicyNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal CreateSecurityPolicyNode? Item
    {
        get => _item;
        set
        {
            _item = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(AlterSecurityPolicyNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Item != null)
            visitor.Visit(Item);
        base.AcceptChildren(ref visitor);
    }
}
