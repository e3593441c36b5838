/*
 * Describes a simple DML trigger: the triggering event clause, optional referencing, edition and
 * ordering clauses, a condition expression and the trigger body. Timing and ForEachRow are plain
 * settings that the walk does not reach.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Not sealed, unlike most nodes here, so subclasses inherit its children and walk order.
/// </summary>
public class SimpleDmlTrigger(TextRange textRange) : AstNode(textRange)
{
    [Child] public TriggerBody TriggerBody { get; init { field = value; SetParent(value); } }

    [Child] public DmlEventClause DmlEventClause { get; init { field = value; SetParent(value); } }

    [Child] public ReferencingClause ReferencingClause { get; init { field = value; SetParent(value); } }

    [Child] public TriggerEditionClause TriggerEditionClause { get; init { field = value; SetParent(value); } }

    [Child] public TriggerOrderingClause TriggerOrderingClause { get; init { field = value; SetParent(value); } }

    [Child] public Expression Condition { get; init { field = value; SetParent(value); } }

    public TriggerTiming Timing { get; init; }

    public bool ForEachRow { get; init; }

    public override string NodeName => nameof(SimpleDmlTrigger);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TriggerBody != null)
            visitor.Visit(TriggerBody);

        if (DmlEventClause != null)
            visitor.Visit(DmlEventClause);

        if (ReferencingClause != null)
            visitor.Visit(ReferencingClause);

        if (TriggerEditionClause != null)
            visitor.Visit(TriggerEditionClause);

        if (TriggerOrderingClause != null)
            visitor.Visit(TriggerOrderingClause);

        if (Condition != null)
            visitor.Visit(Condition);

        base.AcceptChildren(ref visitor);
    }
}
