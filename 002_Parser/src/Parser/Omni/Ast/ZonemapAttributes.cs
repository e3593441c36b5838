/*
 * Holds a list of ZonemapAttributesItem nodes, linked to this node when the array is assigned and
 * visited in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ZonemapAttributes : AstNode
{
    public ZonemapAttributes(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public ZonemapAttributesItem[]? Items
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                {
                    item?.SetParentNode(this);
                }
            }
        }
    }
    
    public override string NodeName => nameof(ZonemapAttributes);

    /// <summary>
    /// A null array, an empty array and null entries all produce no visits. A node listed twice is
    /// visited twice, then the base class's children follow.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
        {
            foreach (var child in Items)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        
        base.AcceptChildren(ref visitor);
    }
}
