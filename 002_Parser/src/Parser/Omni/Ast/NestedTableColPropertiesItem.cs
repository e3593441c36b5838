/*
 * Holds one entry of NestedTableColProperties.Items: optional column properties, physical
 * properties and an array of object properties. All are set once and linked to this node as they
 * arrive. They are visited in declaration order, with the array walked element by element.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NestedTableColPropertiesItem : AstNode
{
    private ColumnProperties columnProperties;

    private PhysicalProperties physicalProperties;

    private ObjectProperties[] objectProperties;

    public NestedTableColPropertiesItem(TextRange textRange) : base(textRange) { }

    [Child]
    public ColumnProperties ColumnProperties
    {
        get => columnProperties;
        init
        {
            columnProperties = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public PhysicalProperties PhysicalProperties
    {
        get => physicalProperties;
        init
        {
            physicalProperties = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ObjectProperties[] ObjectProperties
    {
        get => objectProperties;
        // The array reference is stored as given, so elements swapped into it after initialization
        // are not linked to this node.
        init
        {
            objectProperties = value;
            if (value != null)
            {
                foreach (ObjectProperties i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(NestedTableColPropertiesItem);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ColumnProperties != null)
            visitor.Visit(ColumnProperties);
        if (PhysicalProperties != null)
            visitor.Visit(PhysicalProperties);
        // Both a null array and null elements are skipped, so a partly filled array is walked
        // without error.
        if (ObjectProperties != null)
        {
            foreach (ObjectProperties child in ObjectProperties)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
