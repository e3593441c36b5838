/*
 * Groups a storage table name, a substitutable column clause, a nested table column name and an
 * array of property items, all fixed at construction. Every non-null part, including each non-null
 * array element, is linked to this node. AcceptChildren visits them in that same order, then the
 * base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NestedTableColProperties : AstNode
{
    private FullName storageTable;

    private SubstitutableColumnClause substitutableColumn;

    private FullName nestedTableColumn;

    private NestedTableColPropertiesItem[] items;

    public NestedTableColProperties(TextRange textRange) : base(textRange) { }

    [Child]
    public FullName StorageTable
    {
        get => storageTable;
        init
        {
            storageTable = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public SubstitutableColumnClause SubstitutableColumn
    {
        get => substitutableColumn;
        init
        {
            substitutableColumn = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName NestedTableColumn
    {
        get => nestedTableColumn;
        init
        {
            nestedTableColumn = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public NestedTableColPropertiesItem[] Items
    {
        get => items;
        // A null array is stored as is and links nothing. Null elements inside the array are kept,
        // but they are skipped here and again during the visit.
        init
        {
            items = value;
            if (value != null)
            {
                foreach (NestedTableColPropertiesItem i in value)
                    i?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(NestedTableColProperties);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (StorageTable != null)
            visitor.Visit(StorageTable);
        if (SubstitutableColumn != null)
            visitor.Visit(SubstitutableColumn);
        if (NestedTableColumn != null)
            visitor.Visit(NestedTableColumn);
        if (Items != null)
        {
            foreach (NestedTableColPropertiesItem child in Items)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }

        // Base children come last, after every own child, so visitors see this node's parts first.
        base.AcceptChildren(ref visitor);
    }
}
