/*
 * Wraps a list of XmlNamespaceDeclarationItem nodes. It is distinct from XmlNamespacesClause,
 * which holds XmlNamespacesItem entries instead.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlNamespaces : AstNode
{
    public XmlNamespaces(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Items are linked on assignment and visited in array order, skipping nulls. A null or empty
    /// array leaves the node with no children beyond those of the base class.
    /// </summary>
    [Child]
    public XmlNamespaceDeclarationItem[]? Items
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
    
    public override string NodeName => nameof(XmlNamespaces);
    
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
