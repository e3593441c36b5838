/*
 * Holds an XML query call with the same two children as XmlExistsFunction: an XQuery expression
 * and an XmlPassingClause.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlQueryFunction : BaseFunctionExpression
{
    public XmlQueryFunction(TextRange textRange)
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

    public override string NodeName => nameof(XmlQueryFunction);

    /// <summary>
    /// The query is visited before the passing clause, and both before the base class's children. A
    /// missing passing clause just drops that visit.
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
