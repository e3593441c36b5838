/*
 * Adds a number-of-groups expression to a partitioning function. The expression is linked to this
 * node when set and visited before the children PartitioningFunction itself visits.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NtileFunction : PartitioningFunction
{
    private Expression numberOfGroups;

    public NtileFunction(TextRange textRange) : base(textRange) { }

    [Child]
    public Expression NumberOfGroups
    {
        get => numberOfGroups;
        init
        {
            numberOfGroups = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(NtileFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (NumberOfGroups != null)
            visitor.Visit(NumberOfGroups);
        base.AcceptChildren(ref visitor);
    }
}
