/*
 * Pairs an on/off setting with a list of migration-state nodes. The setting is kept as plain state
 * through GetOptionValue and SetOptionValue. The list is created on first read and owned by this
 * node. Visitors see only the non-null list items, then the base children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class OnOffOptionsNode(TextRange range) : AstNode(range)
{
    private OnOffType optionValue;
    private OwnedList<MigrationStateNode> actions;

    [Child]
    internal OwnedList<MigrationStateNode> Actions {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return actions ?? (actions = new OwnedList<MigrationStateNode>(this));
        }
    }

    internal OnOffType GetOptionValue()
    {
        return optionValue;
    }

    internal void SetOptionValue(OnOffType value)
    {
        optionValue = value;
    }
    
    public override string NodeName => StringResolver.GetString(-322562589);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Actions is not null) {
            foreach (var action in Actions) {
                if (action is not null) {
                    visitor.Visit(action);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
