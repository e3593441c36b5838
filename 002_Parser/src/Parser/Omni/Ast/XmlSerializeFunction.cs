/*
 * Holds an XML serialize call: the value expression, a target data type, optional encoding and
 * version literals, and an indent-size expression. Three further options, Type, Indent and
 * ShowDefaults, are not children. The five node children are linked when set and visited in
 * declaration order. The options are held only on the node itself.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlSerializeFunction : BaseFunctionExpression
{
    public XmlSerializeFunction(TextRange textRange)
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
    public DataTypeDefinition AsDataType
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral? Encoding
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral? Version
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// IndentSize is a child separate from the Indent option. A visitor sees the size but must read
    /// Indent from the node.
    /// </summary>
    [Child]
    public Expression IndentSize
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type, Indent and ShowDefaults are never passed to a visitor.
    /// </summary>
    public XmlValueType Type { get; init; }

    public TriState Indent { get; init; }

    public TriState ShowDefaults { get; init; }

    public override string NodeName => nameof(XmlSerializeFunction);

    /// <summary>
    /// Order is Expression, AsDataType, Encoding, Version, IndentSize, skipping nulls. For example,
    /// a call with only an expression and a type yields two visits before the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
        {
            visitor.Visit(Expression);
        }

        if (AsDataType is not null)
        {
            visitor.Visit(AsDataType);
        }

        if (Encoding is not null)
        {
            visitor.Visit(Encoding);
        }

        if (Version is not null)
        {
            visitor.Visit(Version);
        }
        
        if (IndentSize is not null)
        {
            visitor.Visit(IndentSize);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
