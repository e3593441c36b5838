/*
 * Holds an XML root call: the XML value expression, an optional version expression and a
 * StandaloneType setting.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlRootFunction : BaseFunctionExpression
{
    public XmlRootFunction(TextRange textRange)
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
    public Expression? Version
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    /// <summary>
    /// StandaloneType is a plain value, not a child, so visitors never see it and must read it from
    /// the node.
    /// </summary>
    public XmlRootStandaloneType StandaloneType { get; init; }
    
    public override string NodeName => nameof(XmlRootFunction);

    /// <summary>
    /// Expression is visited before Version. Without a version, only the value expression is
    /// visited before the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }

        if (Version is not null)
        {
            visitor.Visit(Version);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
