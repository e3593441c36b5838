/*
 * Holds a list of HierId nodes, each linked back to this list on init. AcceptChildren visits the
 * non-null ids in list order, then the base children; a null list visits only the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// List of hierarchical ids.
/// </summary>
public sealed class HierIds : AstNode
{
    public HierIds(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public HierId[]? Ids
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(HierIds);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Ids is not null)
        {
            foreach (var node in Ids)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
