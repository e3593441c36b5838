/*
 * Describes a field definition: a name, its data type, an optional mask expression and an optional
 * from–to position pair. Every part is linked back to this node when set. AcceptChildren visits
 * name, data type, mask, start position and end position in that order, skipping absent ones, then
 * the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Identifier + DataType + Mask.
/// </summary>
/// <remarks>
/// After the data type, no comma is used to separate the attributes.
/// </remarks>
public sealed class IdentifierWithDataType : AstNode
{
    public IdentifierWithDataType(TextRange textRange)
        : base(textRange)
    {
    }
    
    /// <summary>
    /// Name is an Identifier node, so it can carry binding info of its own.
    /// </summary>
    [Child]
    public Identifier? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public DataTypeDefinition? DataType
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// &lt;expr&gt; is a date mask expression, or field is a RAW field or a LONG RAW, or field is a CHAR, VARCHAR,
    /// VARRAW, DATE, NUMBER, or DECIMAL EXTERNAL field.
    /// </summary>
    [Child]
    public Expression? Mask
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// PositionFrom and PositionTo are separate children, so either can be set without the other,
    /// and traversal visits each one only if present.
    /// </summary>
    [Child]
    public IntegerLiteral? PositionFrom
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public IntegerLiteral? PositionTo
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IdentifierWithDataType);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null) visitor.Visit(Name);
        if (DataType is not null) visitor.Visit(DataType);
        if (Mask is not null) visitor.Visit(Mask);
        if (PositionFrom is not null) visitor.Visit(PositionFrom);
        if (PositionTo is not null) visitor.Visit(PositionTo);

        base.AcceptChildren(ref visitor);
    }
}
