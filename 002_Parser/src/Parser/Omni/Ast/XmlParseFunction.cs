/*
 * Holds an XML parse call: the input expression as its one child and an XmlValueType option.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlParseFunction : BaseFunctionExpression
{
    public XmlParseFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression Expression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// Type is stored as a value, not a child, so visitors see only Expression and must read Type
    /// from the node.
    /// </summary>
    public XmlValueType Type { get; init; }

    public override string NodeName => nameof(XmlParseFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
