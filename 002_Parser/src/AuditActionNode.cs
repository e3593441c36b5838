/*
 * Stores one audit action specification item type as plain state. The node has no children of its
 * own to visit.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AuditActionNode : AstNode
{
    private AuditActionSpecificationItemType ActionType;

    public AuditActionNode(TextRange location) : base(location) {}

    internal AuditActionSpecificationItemType GetActionType() => ActionType;
    internal void SetActionType(AuditActionSpecificationItemType val) => ActionType = val;

    public override string NodeName => StringResolver.GetString(-322551847);
}
