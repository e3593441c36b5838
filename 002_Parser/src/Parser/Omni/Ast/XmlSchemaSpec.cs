/*
 * Names the schema element for an XML type column, with an optional schema URL expression.
 * XmlTypeColumnProperties holds it as SchemaSpec.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlSchemaSpec : AstNode
{
    public XmlSchemaSpec(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression Element
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public Expression? XmlSchemaUrl
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(XmlSchemaSpec);

    /// <summary>
    /// Element is visited before XmlSchemaUrl, skipping either if null, then the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Element is not null)
        {
            visitor.Visit(Element);
        }

        if (XmlSchemaUrl is not null)
        {
            visitor.Visit(XmlSchemaUrl);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
