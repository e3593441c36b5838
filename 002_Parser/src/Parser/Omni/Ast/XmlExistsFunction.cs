/*
 * Holds an XML existence test: an XQuery expression and an XmlPassingClause, each linked to this
 * node when set.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlExistsFunction : BaseFunctionExpression
{
    public XmlExistsFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression XQuery
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public XmlPassingClause PassingClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(XmlExistsFunction);

    /// <summary>
    /// The query is always visited before its passing clause, and both before the base class's
    /// children. Either child may be absent, in which case its visit is dropped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (XQuery is not null)
        {
            visitor.Visit(XQuery);
        }

        if (PassingClause is not null)
        {
            visitor.Visit(PassingClause);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
