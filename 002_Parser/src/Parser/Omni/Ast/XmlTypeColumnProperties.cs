/*
 * Subclause describing an XML type column: the column identifier, an optional XmlTypeStorage and
 * an optional XmlSchemaSpec. They are linked when set and visited in that order. It derives from
 * Subclause rather than from AstNode directly.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class XmlTypeColumnProperties : Subclause
{
    public XmlTypeColumnProperties(TextRange textRange)
        : base(textRange)
    {
    }
    
    [Child]
    public Identifier Column
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public XmlTypeStorage? Storage
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    [Child]
    public XmlSchemaSpec? SchemaSpec
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => nameof(XmlTypeColumnProperties);

    /// <summary>
    /// Order is Column, Storage, SchemaSpec, skipping nulls. For example, a column with only a
    /// schema spec yields Column then SchemaSpec before the base class.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Column is not null)
        {
            visitor.Visit(Column);
        }
        
        if (Storage is not null)
        {
            visitor.Visit(Storage);
        }

        if (SchemaSpec is not null)
        {
            visitor.Visit(SchemaSpec);    
        }
        
        base.AcceptChildren(ref visitor);
    }
}
