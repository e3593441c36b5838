/*
 * Node for an XML aggregate call. It holds an expression for the XML value plus an optional
 * ordering clause, each attached to this node when set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlAggFunction : BaseFunctionExpression
{
    public XmlAggFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression XMLTypeInstance
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public OrderByClause OrderByClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(XmlAggFunction);

    /// <summary>
    /// The value expression is visited before the ordering clause, then the base class's children.
    /// A missing child is skipped, so a visitor cannot tell from position alone which one it
    /// received.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (XMLTypeInstance is not null)
        {
            visitor.Visit(XMLTypeInstance);
        }

        if (OrderByClause is not null)
        {
            visitor.Visit(OrderByClause);
        }

        base.AcceptChildren(ref visitor);
    }
}
