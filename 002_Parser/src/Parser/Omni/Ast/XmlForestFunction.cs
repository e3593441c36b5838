/*
 * Holds the arguments of an XML forest call as XmlAliasedExpression items, the same shape as
 * XmlColattValFunction.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlForestFunction : BaseFunctionExpression
{
    public XmlForestFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// Each non-null item is linked when the array is assigned and visited in array order. A null
    /// array, an empty array or a null entry produces no visit for it. A repeated node is visited
    /// once per occurrence.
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

    public override string NodeName => nameof(XmlForestFunction);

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
