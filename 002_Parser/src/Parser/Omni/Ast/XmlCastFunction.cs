/*
 * Holds a cast of an XML value: the source Expression, the target DataTypeDefinition and an XPath
 * expression. Unlike most function nodes here, it derives directly from Expression rather than
 * BaseFunctionExpression.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlCastFunction : Expression
{
    public XmlCastFunction(TextRange textRange)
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

    [Child]
    public DataTypeDefinition DataType
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression XPath
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => nameof(XmlCastFunction);

    /// <summary>
    /// Children are visited as source, type, path, then the base class. Any null child is skipped,
    /// so the same visit position can mean a different child from node to node.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }

        if (DataType is not null)
        {
            visitor.Visit(DataType);
        }

        if (XPath is not null)
        {
            visitor.Visit(XPath);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
