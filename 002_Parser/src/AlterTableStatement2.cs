/*
 * Holds an ALTER TABLE target name and an ordered list of item nodes, and converts them into the
 * shared Omni model. BuildAlterTable walks Items in order and passes each one to
 * TransformAlterTableItem. It keeps only the non-null results, so an item kind the switch does not
 * handle is dropped instead of failing the whole statement. When nothing is left, the whole build
 * returns null, and callers must read null as "no convertible change". The name and the items are
 * both children that record this node as their parent, and both are offered to visitors.
 */
using Parser.Base;
using Parser.Db2;
using Parser.Db2.Ast;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Omni = Parser.Omni;

internal sealed class AlterTableStatement2 : Statement
{
    /// <summary>
    /// Created on the first read of Items, so a statement whose items were never touched keeps this
    /// null, and AcceptChildren skips it.
    /// </summary>
    private OwnedList<AlterTableItemNode> alterTableItems;
    private QualifiedName2 tableName;

    [Child]
    internal QualifiedName2 TableName
    {
        get => tableName;
        set
        {
            tableName = value;
            // Links the new name back to this node; assigning null clears the field and leaves the
            // previous child's parent link as it was.
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<AlterTableItemNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => alterTableItems ??= new (this);
    }

    public override string NodeName => StringResolver.GetString(-322511545);

    public AlterTableStatement2(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Example: the items AddColumn, an unhandled kind and AddUnique give an AlterTable with two
    /// items in that source order. Only a list made entirely of unhandled kinds, or an empty list,
    /// gives null.
    /// </summary>
    internal Omni.Ast.AlterTable BuildAlterTable()
    {
        var items = new List<Omni.Ast.AlterTableItem>();
        foreach (var child in Items)
        {
            var item = TransformAlterTableItem(child);
            if (item != null)
            {
                items.Add(item);
            }
        }

        // Returning null instead of an empty AlterTable marks a statement that had no convertible
        // items.
        if (items.Count == 0)
        {
            return null;
        }

        return new Omni.Ast.AlterTable(this.TextRange)
        {
            TableName = this.TableName.ToOmniFullName(),
            Items = items.ToArray()
        };
    }

    private static Omni.Ast.AlterTableItem TransformAlterTableItem(AlterTableItemNode alterTableItem)
    {
        var itemType = alterTableItem.GetItemType();

        switch (itemType)
        {
            case AlterTableItemType.AddColumn:
                // The new column definition is read from the item's Index member.
                var column = alterTableItem.Index.BuildColumnDefinition();
                return new Omni.Ast.AlterTableItem(alterTableItem.TextRange)
                {
                    Column = column
                };

            case AlterTableItemType.AddForeignKey:
                var foreignKey = alterTableItem.Definition.AsOmniForeignKey();
                var fkConstraint = new Omni.Ast.TableConstraint(alterTableItem.TextRange)
                {
                    Name = alterTableItem.Fallback.ToOmniFullName().Obj,
                    ForeignKey = foreignKey
                };
                return new Omni.Ast.AlterTableItem(alterTableItem.TextRange)
                {
                    Constraint = fkConstraint
                };

            case AlterTableItemType.AddPrimaryKey:
                // Each key column becomes a DescendableExpression with one expression and
                // Descending fixed to false. For example, columns (A, B) give two ascending
                // entries in that order.
                var pkIndex = new Omni.Ast.TableIndex(alterTableItem.TextRange)
                {
                    Type = Omni.IndexType.Primary,
                    Columns = alterTableItem.Columns
                        .Select(c => new Omni.Ast.DescendableExpression(c.TextRange)
                        {
                            Expressions = new Omni.Ast.Expression[] { c.ToOmniIdentifier() },
                            Descending = false
                        })
                        .ToArray()
                };
                return new Omni.Ast.AlterTableItem(alterTableItem.TextRange) { Index = pkIndex };

            case AlterTableItemType.AddUnique:
                // Built the same way as the primary key, except that the columns come from the
                // item's Constraints list and the index type is Unique.
                var uniqueIndex = new Omni.Ast.TableIndex(alterTableItem.TextRange)
                {
                    Type = Omni.IndexType.Unique,
                    Columns = alterTableItem.Constraints
                        .Select(c => new Omni.Ast.DescendableExpression(c.TextRange)
                        {
                            Expressions = new Omni.Ast.Expression[] { c.ToOmniIdentifier() },
                            Descending = false
                        })
                        .ToArray()
                };
                return new Omni.Ast.AlterTableItem(alterTableItem.TextRange) { Index = uniqueIndex };

            default:
                // A null return makes BuildAlterTable skip this item.
                return null;
        }
    }

    /// <summary>
    /// Visits the name first, then each non-null item in list order, then the base class's
    /// children. Null entries in the list are never passed to the visitor.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (tableName != null)
            visitor.Visit(tableName);
        if (alterTableItems != null)
            foreach (var item in alterTableItems)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
