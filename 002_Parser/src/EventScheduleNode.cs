/*
 * The name of an event dropped by ALTER EVENT SESSION ... DROP EVENT (the parsers set FullName).
 */
using Parser.Base;

internal sealed class EventScheduleNode : AstNode
{
    private FullyQualifiedNameNode _fullName;

    public EventScheduleNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode FullName
    {
        get => _fullName;
        set { _fullName = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(EventScheduleNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FullName != null)
            visitor.Visit(FullName);
        base.AcceptChildren(ref visitor);
    }
}
