/*
 * One ADD or DROP clause of an ALTER EVENT SESSION: the clause kind, the added event (Schedule)
 * or the dropped event (Body).
 */
using Parser.Base;
using Parser.TSQL.Base;

/// <summary>
/// Keeps the clause kind as a plain value, outside the visited children, plus two optional child
/// nodes that are attached to this node when set and visited in a fixed order.
/// </summary>
internal sealed class AlterEventNode : AstNode
{
    private AlterEventAddDropType _eventAddDropType;
    private UpdateStatementNode _schedule;
    private EventScheduleNode _body;

    public AlterEventNode(TextRange textRange) : base(textRange)
    {
    }

    internal AlterEventAddDropType GetEventAddDropType() => _eventAddDropType;

    internal void SetEventAddDropType(AlterEventAddDropType value) => _eventAddDropType = value;

    [Child]
    internal UpdateStatementNode Schedule
    {
        get => _schedule;
        // Only a non-null value gets this node as its parent; assigning null just empties the
        // slot.
        set { _schedule = value; value?.SetParentNode(this); }
    }

    [Child]
    internal EventScheduleNode Body
    {
        get => _body;
        set { _body = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(AlterEventNode);

    /// <summary>
    /// Visits Schedule before Body whatever their order in the text, skips either one when null,
    /// then hands on to the base children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Schedule != null)
            visitor.Visit(Schedule);
        if (Body != null)
            visitor.Visit(Body);
        base.AcceptChildren(ref visitor);
    }
}
