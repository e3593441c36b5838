/*
 * Holds the items of an XmlColattValFunction call as an array of XmlAliasedExpression nodes. The
 * setter links the items and AcceptChildren visits them in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlColattValFunction : BaseFunctionExpression
{
    public XmlColattValFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// A null array and null entries are both tolerated: they are neither linked nor visited. An
    /// empty array produces no visits. The same node listed twice is linked twice and visited
    /// twice.
    /// </summary>
    [Child]
    public XmlAliasedExpression[]? Items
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
    
    public override string NodeName => nameof(XmlColattValFunction);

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
