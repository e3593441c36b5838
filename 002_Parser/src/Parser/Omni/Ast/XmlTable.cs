/*
 * Represents an XML table call. It holds the XQuery string literal, an XmlTableOptions node
 * carrying the passing clause and column list, and an optional XmlNamespacesClause.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlTable : BaseFunctionExpression
{
    public XmlTable(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public StringLiteral XQueryString
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public XmlTableOptions Options
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public XmlNamespacesClause? Namespaces
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => nameof(XmlTable);

    /// <summary>
    /// The query string is visited first, then options, then namespaces. Namespace declarations
    /// therefore reach the visitor after the columns inside Options. A visitor needing them first
    /// must read Namespaces itself before walking the children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (XQueryString is not null)
        {
            visitor.Visit(XQueryString);
        }

        if (Options is not null)
        {
            visitor.Visit(Options);
        }

        if (Namespaces is not null)
        {
            visitor.Visit(Namespaces);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
