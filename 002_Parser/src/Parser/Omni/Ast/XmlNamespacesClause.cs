/*
 * Holds the namespace list that XmlTable keeps in its Namespaces property, as an array of
 * XmlNamespacesItem nodes.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlNamespacesClause : AstNode
{
    public XmlNamespacesClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public XmlNamespacesItem[]? Items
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

    public override string NodeName => nameof(XmlNamespacesClause);

    /// <summary>
    /// Items are visited in array order with null entries skipped. A node placed twice in the array
    /// is visited twice, and is re-linked to this clause for each occurrence when the array is set.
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
