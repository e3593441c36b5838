/*
 * One column of an XmlTable: its name, an optional data type, an optional path expression and an
 * optional default expression. An XmlTableColumnType is kept alongside as a plain value.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlTableColumn : AstNode
{
    public XmlTableColumn(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Identifier Name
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
    
    [Child]
    public Expression? Path
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public Expression? Default
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is not a child and is never visited, so visitors must read it from the node.
    /// </summary>
    public XmlTableColumnType Type { get; init; }

    public override string NodeName => nameof(XmlTableColumn);

    /// <summary>
    /// Order is Name, DataType, Path, Default. For example, a column given only a name and a type
    /// yields two visits before the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        if (DataType is not null)
        {
            visitor.Visit(DataType);
        }

        if (Path is not null)
        {
            visitor.Visit(Path);
        }
        
        if (Default is not null)
        {
            visitor.Visit(Default);
        }
        
        base.AcceptChildren(ref visitor);
    }
}
