/*
 * Wraps one FullName as a hierarchy id node. The name is linked back to this node on init and,
 * when present, is visited before the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Individual hierarchy Id.
/// </summary>
public sealed class HierId : AstNode
{
    public HierId(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public FullName? Id
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(HierId);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Id is not null) visitor.Visit(Id);

        base.AcceptChildren(ref visitor);
    }
}
