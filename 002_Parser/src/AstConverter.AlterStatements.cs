/*
 * Translates ALTER TABLE, ALTER TRIGGER and ALTER VIEW statements and variable assignments between
 * the neutral Omni tree and the T-SQL tree, with one method for each direction of each construct.
 * In the Omni-to-T-SQL direction, ALTER TABLE items are grouped by kind, because one Omni
 * statement may mix drops, column changes and additions while each T-SQL node carries a single
 * alter type. The reverse direction builds one Omni statement from one T-SQL node and throws for
 * alter types it cannot map. Identifier, name, expression and data type conversion are delegated
 * to shared helpers of the partial AstConverter class, so the methods here only rearrange nodes
 * and map enums.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using Parser.Base;
using System.Collections.Generic;
using System.Linq;
using Omni = Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Returns the Omni statement as zero or more T-SQL statements in a fixed order: at most one
    /// Drop statement holding every drop item, then one AlterColumn statement per column change,
    /// then at most one Add statement holding every added column and constraint. For example, the
    /// items [drop column a, alter nullability of b, add column c, add primary key pk] give three
    /// statements: Drop(a), AlterColumn(b), Add(c, pk). Item kinds outside the three groups are
    /// ignored, and a null input or an empty item list gives an empty array.
    /// </summary>
    internal AlterTableStatement3[] ConvertAlterTable(Omni.AlterTable? alterTable)
    {
        if (alterTable == null)
        {
            return [];
        }

        // Despite the variable name, this group holds the column and constraint drops, which
        // become one Drop statement. A null Items array is treated as empty in all three filters.
        var unsupportedItems = (alterTable.Items ?? Array.Empty<Omni.AlterTableItem>()).Where(obj =>
            obj.Type is Parser.Omni.AlterTableItemType.DropColumnDefinition
                or Parser.Omni.AlterTableItemType.DropTableConstraintDefinition).ToArray();
        // Added columns and added table constraints; these go into the single Add statement built
        // at the end.
        var supportedItems = (alterTable.Items ?? Array.Empty<Omni.AlterTableItem>())
            .Where(obj => obj.Type is Parser.Omni.AlterTableItemType.AddColumnDefinition
                or Parser.Omni.AlterTableItemType.AddTableConstraintDefinition).ToArray();
        // Type changes and nullability changes; each one becomes its own AlterColumn statement.
        var alterColumnItems = (alterTable.Items ?? Array.Empty<Omni.AlterTableItem>())
            .Where(obj => obj.Type is Parser.Omni.AlterTableItemType.AlterColumnDefinition
                or Parser.Omni.AlterTableItemType.AlterColumnNullability).ToArray();
        // Collects the statements in emit order; the drop statement must come first to keep the
        // order described for this method.
        var result = new List<AlterTableStatement3>();

        // The Drop statement is only created when there is at least one drop item, so a statement
        // with no items is never emitted.
        if (unsupportedItems.Length > 0)
        {
            var dropTable = new AlterTableStatement3(alterTable.TextRange);
            dropTable.TableName = ToInternalFullName(alterTable.TableName);
            dropTable.SetAlterType(AlterTableType.Drop);

            foreach (var item in unsupportedItems)
            {
                var alterTableDropItem = new AlterTableDropStatement(item.TextRange);
                // Every item in this group that is not a column drop is a constraint drop, so a
                // two-way choice covers the group.
                alterTableDropItem.SetDropItemType(item.Type == Parser.Omni.AlterTableItemType.DropColumnDefinition
                    ? AlterTableDropItemType.DropColumn
                    : AlterTableDropItemType.DropConstraint);
                alterTableDropItem.SetIfExists(item.IfExists);

                var column = item.ColumnName;

                // A constraint drop normally has no column name, which leaves DropItems empty;
                // ToOmniDropItem reads only DropItems[0] when converting back.
                if (column != null)
                {
                    alterTableDropItem.DropItems.Add(new FullyQualifiedNameNode(column.TextRange)
                    {
                        ObjectIdentifier = ToTsqlIdentifier(column)
                    });
                }

                var constraint = item.ConstraintItems;

                // Only the first constraint name is carried over, and it is stored in Action
                // rather than in DropItems; ToOmniDropItem reads it back from Action.
                if (constraint is { Length: > 0 })
                {
                    // The null-conditional guards against a null first element, in which case the
                    // drop has no constraint name.
                    var constraintName = constraint[0]?.Obj;

                    if (constraintName != null)
                    {
                        alterTableDropItem.Action = ToTsqlIdentifier(constraintName);
                    }
                }

                dropTable.PartitionItems.Add(alterTableDropItem);
            }

            result.Add(dropTable);
        }

        // One AlterColumn statement per item keeps each column change separate, because the node
        // holds exactly one column and one new type.
        foreach (var item in alterColumnItems)
        {
            var alterColumn = new AlterTableStatement3(item.TextRange);
            alterColumn.TableName = ToInternalFullName(alterTable.TableName);
            alterColumn.SetAlterType(AlterTableType.AlterColumn);

            // The column is taken from ColumnName when present and otherwise from the name of the
            // attached column definition; if both are missing the column stays null.
            SimpleName? columnNameFullName = null;
            var itemColumnName = item.ColumnName;

            if (itemColumnName != null)
            {
                columnNameFullName = ToTsqlIdentifier(itemColumnName);
            }
            else
            {
                var itemColumnDef = item.Column ?? null;
                var itemColumnDefName = itemColumnDef?.Name;

                if (itemColumnDefName != null)
                {
                    columnNameFullName = ToTsqlIdentifier(itemColumnDefName);
                }
            }

            // Only a user-defined type name becomes the new type; a built-in data type on the
            // column definition is not carried into this node.
            var userTypeName = item.Column?.DataType?.UserTypeName?.Obj;

            // OldTypeNode holds the column name and NewTypeNode holds the new type name;
            // ToOmniAlterColumn and BuildAlterColumnDataType read the fields with the same
            // meaning.
            AlterColumnPrecisionNode alterColumn1 = new AlterColumnPrecisionNode(item.TextRange)
            {
                OldTypeNode = columnNameFullName,
                NewTypeNode = userTypeName != null ? ToTsqlIdentifier(userTypeName) : null
            };

            // Only nullability items get a null or not-null entry in Defaults; a plain type change
            // leaves Defaults empty.
            if (item.Type == Parser.Omni.AlterTableItemType.AlterColumnNullability)
            {
                alterColumn1.Defaults.Add(TransformNullability(item.TextRange, item.NotNull));
            }

            alterColumn.Storage = alterColumn1;
            result.Add(alterColumn);
        }

        // With no additions the drop and alter statements are returned as they are, and no empty
        // Add statement is produced.
        if (supportedItems.Length == 0)
        {
            return result?.ToArray();
        }

        // A single Add statement collects every added column and constraint in their original
        // order.
        var alterTable1 = new AlterTableStatement3(alterTable.TextRange);
        alterTable1.TableName = ToInternalFullName(alterTable.TableName);
        alterTable1.SetAlterType(AlterTableType.Add);
        AlterTableStatement3 addTable = alterTable1;

        foreach (var item in supportedItems)
        {
            // An added column becomes a column-definition item whose name and data type are
            // converted by the shared helpers.
            if (item.Type == Parser.Omni.AlterTableItemType.AddColumnDefinition)
            {
                var column = item.Column;

                if (column != null)
                {
                    var tableItem = new ConstraintNode2(item.TextRange);
                    tableItem.SetTableItemType(TableItemType.ColumnDefinition);
                    tableItem.Options = new ClauseListNode2(item.TextRange)
                    {
                        NameNode = ToTsqlIdentifier(column.Name),
                        SchemaNode = ToBaseDataType(column.DataType)
                    };
                    addTable.ConstraintItems.Add(tableItem);

                    // The continue skips the constraint check below once the column has been
                    // added; an add-column item with a null Column falls through and is dropped
                    // because its type fails that check.
                    continue;
                }
            }

            if (item.Type == Parser.Omni.AlterTableItemType.AddTableConstraintDefinition)
            {
                var constraint = item.Constraint;

                if (constraint != null)
                {
                    AlterTableConstraintType constraintType;

                    // Only primary key, unique, foreign key and check constraints are mapped; any
                    // other kind becomes Invalid and the item is left out of the Add statement
                    // without an error.
                    switch (constraint.Type)
                    {
                        case Parser.Omni.TableConstraintType.PrimaryKey:
                            constraintType = AlterTableConstraintType.PrimaryKey;
                            break;
                        case Parser.Omni.TableConstraintType.Unique:
                            constraintType = AlterTableConstraintType.Unique;
                            break;
                        case Parser.Omni.TableConstraintType.ForeignKey:
                            constraintType = AlterTableConstraintType.ForeignKey;
                            break;
                        case Parser.Omni.TableConstraintType.Check:
                            constraintType = AlterTableConstraintType.Check;
                            break;
                        default:
                            constraintType = AlterTableConstraintType.Invalid;
                            break;
                    }

                    var constraintType1 = constraintType;

                    // Constraints of an unmapped kind end here, so the Add statement may come out
                    // with no items even though supportedItems was not empty.
                    if (constraintType1 != AlterTableConstraintType.Invalid)
                    {
                        var constraintItem = new AlterTableConstraint(item.TextRange);
                        constraintItem.SetConstraintType(constraintType1);
                        constraintItem.ColumnRef = ToTsqlIdentifier(constraint.Name);

                        var constraintType2 = constraint.KeyColumns;

                        // Key columns are copied for every constraint kind that has them, as sort
                        // items so that any ascending or descending order is kept.
                        if (constraintType2 is { Length: > 0 })
                        {
                            constraintItem.IndexOptions.AddRange(constraintType2.Select(ToBaseSortItem));
                        }

                        // Foreign key columns go into ColumnList, and the referenced table and
                        // columns go into their own fields; ToOmniTableItem rebuilds the foreign
                        // key from these same fields.
                        var constraintForeignKey = constraint.ForeignKey;

                        if (constraintForeignKey != null)
                        {
                            var constraintKeyColumns = constraintForeignKey.Columns;

                            if (constraintKeyColumns is { Length: > 0 })
                            {
                                constraintItem.ColumnList.AddRange(constraintKeyColumns.Select(ToTsqlIdentifier));
                            }

                            var constraintReferences = constraintForeignKey.References;

                            if (constraintReferences != null)
                            {
                                constraintItem.ReferencedTable = ToInternalFullName(constraintReferences.ReferencedTable);

                                var referencedColumns = constraintReferences.ReferencedColumns;

                                if (referencedColumns is { Length: > 0 })
                                {
                                    constraintItem.ReferencedColumns.AddRange(referencedColumns.Select(ToTsqlIdentifier));
                                }
                            }
                        }

                        // The check expression is stored in the node's DefaultExpression field;
                        // ToOmniTableItem reads DefaultExpression back as the check expression.
                        var constraintCheckExpression = constraint.CheckExpression;

                        if (constraintCheckExpression != null)
                        {
                            constraintItem.DefaultExpression = TranslateExpression(constraintCheckExpression);
                        }

                        // The constraint is wrapped in a table item of kind Constraint so that it
                        // sits in the same list as added column definitions.
                        var tableItem = new ConstraintNode2(item.TextRange);
                        tableItem.SetTableItemType(TableItemType.Constraint);
                        tableItem.Definition = constraintItem;
                        addTable.ConstraintItems.Add(tableItem);
                    }
                }
            }
        }

        // The Add statement is appended last, after any Drop and AlterColumn statements.
        result.Add(addTable);

        return result.ToArray();
    }

    /// <summary>
    /// Gives the reason text passed to TranspilationNotImplementedException when ToOmniAlterTable
    /// meets an alter type it cannot map; any kind not listed here gives "unknown".
    /// </summary>
    static string GetAlterTypeName(AlterTableType alterTableType)
    {
        return alterTableType switch
        {
            AlterTableType.SwitchPartition => "out of scope for Salesforce",
            AlterTableType.SplitRange or AlterTableType.MergeRange => "out of scope for SquirrelSQL",
            AlterTableType.RebuildPartition => "out of scope for TimesTen",
            AlterTableType.SetSystemVersioning => "should not be encrypted",
            _ => "unknown"
        };
    }

    /// <summary>
    /// Builds one Omni ALTER TABLE from one T-SQL node by reading the list that belongs to its
    /// alter type: ConstraintItems for Add, PartitionItems for Drop, and Storage for AlterColumn.
    /// Every other alter type throws TranspilationNotImplementedException, with a reason taken from
    /// GetAlterTypeName.
    /// </summary>
    internal Omni.AlterTable ToOmniAlterTable(AlterTableStatement3 alterTable)
    {
        var items = new List<Omni.AlterTableItem>();

        switch (alterTable.GetAlterType())
        {
            case AlterTableType.Add:
                // Period items are filtered out first, because ToOmniTableItem has no branch for
                // them and would throw.
                items.AddRange(alterTable.ConstraintItems
                    .Where(obj => obj.GetTableItemType() != TableItemType.PeriodForSystemTime)
                    .Select(ToOmniTableItem));
                break;
            case AlterTableType.Drop:
                foreach (var item in alterTable.PartitionItems)
                {
                    items.Add(ToOmniDropItem(item));
                }
                break;
            case AlterTableType.AlterColumn:
                var alterColumn = alterTable.Storage;

                if (alterColumn != null)
                {
                    items.Add(ToOmniAlterColumn(alterColumn));
                }
                break;
            // Alter types such as partition switching, range split or merge, and system versioning
            // end here.
            default:
                throw new TranspilationNotImplementedException($"Invalid alter type {alterTable.GetAlterType()}",
                    alterTable.TextRange, GetAlterTypeName(alterTable.GetAlterType()));
        }

        return new Omni.AlterTable(alterTable.TextRange)
        {
            TableName = ToOmniFullName(alterTable.TableName),
            Items = items.ToArray()
        };
    }

    /// <summary>
    /// Converts one drop item back to Omni form; drop kinds without an Omni counterpart get the
    /// Invalid item type rather than an error.
    /// </summary>
    private Omni.AlterTableItem ToOmniDropItem(AlterTableDropStatement alterTableDropItem)
    {
        var type = alterTableDropItem.GetDropItemType() switch
        {
            AlterTableDropItemType.DropColumn => Parser.Omni.AlterTableItemType.DropColumnDefinition,
            AlterTableDropItemType.DropConstraint => Parser.Omni.AlterTableItemType.DropTableConstraintDefinition,
            AlterTableDropItemType.DropPeriodForSystemTime => Parser.Omni.AlterTableItemType.DropTablePeriodDefinition,
            _ => Parser.Omni.AlterTableItemType.Invalid
        };

        // Only the first drop item is read, matching ConvertAlterTable, which adds at most one
        // column per drop item.
        var column = alterTableDropItem.DropItems.Count > 0 ? alterTableDropItem.DropItems[0] : null;

        return new Omni.AlterTableItem(alterTableDropItem.TextRange)
        {
            Type = type,
            ColumnName = column?.ObjectIdentifier != null ? ToOmniIdentifier(column.ObjectIdentifier) : null,
            ConstraintItems = alterTableDropItem.Action != null
                ? new[]
                {
                    new Omni.FullName(alterTableDropItem.Action.TextRange)
                        { Obj = ToOmniIdentifier(alterTableDropItem.Action) }
                }
                : Array.Empty<Omni.FullName>(),
            IfExists = alterTableDropItem.GetIfExists()
        };
    }

    /// <summary>
    /// The result is always an AlterColumnDefinition item, and its column name appears both on the
    /// column definition and in ColumnName.
    /// </summary>
    private Omni.AlterTableItem ToOmniAlterColumn(AlterColumnPrecisionNode beforeAlter)
    {
        return new Omni.AlterTableItem(beforeAlter.TextRange)
        {
            Type = Parser.Omni.AlterTableItemType.AlterColumnDefinition,
            Column = new Omni.ColumnDefinition(beforeAlter.TextRange)
            {
                Name = ToOmniIdentifier(beforeAlter.OldTypeNode),
                DataType = BuildAlterColumnDataType(beforeAlter)
            },
            ColumnName = ToOmniIdentifier(beforeAlter.OldTypeNode)
        };
    }

    /// <summary>
    /// Returns null when no new type is set. Otherwise the type name is parsed as a built-in T-SQL
    /// type; if it is not one, it becomes a user-defined type that keeps the name. For example, a
    /// built-in name with precision 10 and scale 2 gives that built-in type with the literals "10"
    /// and "2", while an unknown name gives UserDefinedType with that name.
    /// </summary>
    private Omni.DataTypeDefinition? BuildAlterColumnDataType(AlterColumnPrecisionNode beforeAlter)
    {
        var newDataType = beforeAlter.NewTypeNode;

        if (newDataType == null)
        {
            return null;
        }

        // Only the type name text is parsed here; precision and scale come from separate nodes on
        // the alter column node.
        var dataType = TSqlSemanticLookahead.ParseDataType(newDataType.Name);

        if (dataType == DataType.Invalid)
        {
            return new Omni.DataTypeDefinition(newDataType.TextRange)
            {
                Type = OmniType.UserDefinedType,
                UserTypeName = new Omni.FullName(newDataType.TextRange) { Obj = ToOmniIdentifier(newDataType) }
            };
        }

        // Precision and scale are kept as integer literals built from the node text, and are null
        // when the nodes are absent.
        return new Omni.DataTypeDefinition(newDataType.TextRange)
        {
            Type = ToOmniType(dataType),
            Precision = beforeAlter.PrecisionNode is { } precision ? new Omni.IntegerLiteral(precision.GetName(), precision.TextRange) : null,
            Scale = beforeAlter.ScaleNode is { } scale ? new Omni.IntegerLiteral(scale.GetName(), scale.TextRange) : null
        };
    }

    /// <summary>
    /// Converts one Omni item into a T-SQL table item and returns null for a null input. An added
    /// column gets its name and data type. An added constraint only sets the item kind and leaves
    /// the definition empty. Any other item kind returns an item with no kind set.
    /// </summary>
    internal ConstraintNode2? ConvertAlterTableItem(Omni.AlterTableItem? alterTableItem)
    {
        if (alterTableItem == null)
        {
            return null;
        }

        var tableItem = new ConstraintNode2(alterTableItem.TextRange);

        if (alterTableItem.Type == Parser.Omni.AlterTableItemType.AddColumnDefinition)
        {
            var column = alterTableItem.Column;

            if (column != null)
            {
                tableItem.SetTableItemType(TableItemType.ColumnDefinition);
                tableItem.Options = new ClauseListNode2(column.TextRange)
                {
                    NameNode = ToTsqlIdentifier(column.Name),
                    SchemaNode = ToBaseDataType(column.DataType)
                };

                return tableItem;
            }
        }

        if (alterTableItem.Type == Parser.Omni.AlterTableItemType.AddTableConstraintDefinition)
        {
            var constraint = alterTableItem.Constraint;

            if (constraint != null)
            {
                tableItem.SetTableItemType(TableItemType.Constraint);
            }
        }

        return tableItem;
    }

    /// <summary>
    /// Converts a T-SQL table item to an Omni add item. Column definitions keep their default,
    /// nullability and identity; computed columns keep their expression; constraints are rebuilt by
    /// the local CreateConstraint. Any other kind, or a missing inner node, throws.
    /// </summary>
    internal Omni.AlterTableItem ToOmniTableItem(ConstraintNode2 tableItem)
    {
        if (tableItem.GetTableItemType() == TableItemType.ColumnDefinition)
        {
            var colDef = tableItem.Options;

            if (colDef != null)
            {
                var constraints = new List<Omni.ColumnConstraint>();
                var attributes = new List<Omni.ColumnAttribute>();
                // A default is taken from OptionsNode first and otherwise from the first header
                // item of kind Default, so at most one default attribute is produced.
                SqlExpression? defOptions = colDef.OptionsNode;
                defOptions ??= colDef.HeaderItems
                    .FirstOrDefault(obj => obj.GetAlterItemType() == AlterTableColumnDefinitionItemType.Default)?.Column;

                if (defOptions != null)
                {
                    attributes.Add(new Omni.ColumnAttribute(defOptions.TextRange)
                    {
                        Type = Parser.Omni.ColumnAttributeType.Default,
                        DefaultExpression = ToOmniExpression(defOptions)!
                    });
                }

                foreach (var item in colDef.HeaderItems)
                {
                    // A header item counts as not-null or null either by its alter kind or by its
                    // nullability flag. If both tests match, the constraint is recorded as NOT
                    // NULL because NotNull takes isNotNull.
                    var isNotNull = item.GetAlterItemType() == AlterTableColumnDefinitionItemType.NotNull ||
                                    item.GetNullability() == NullabilityType.NotNull;
                    var isNull = item.GetAlterItemType() == AlterTableColumnDefinitionItemType.Null ||
                                 item.GetNullability() == NullabilityType.Null;

                    // Nullability items are checked before identity, so an item that matches both
                    // adds only a nullability constraint.
                    if (isNotNull || isNull)
                    {
                        constraints.Add(new Omni.ColumnConstraint(item.TextRange)
                            { Type = Parser.Omni.ColumnConstraintType.Nullability, NotNull = isNotNull });
                    }
                    else if (item.GetAlterItemType() == AlterTableColumnDefinitionItemType.Identity)
                    {
                        var identity = item.DefaultValue;

                        if (identity != null)
                        {
                            attributes.Add(new Omni.ColumnAttribute(item.TextRange)
                                { Type = Parser.Omni.ColumnAttributeType.Identity, Identity = ToOmniIdentityFunction(identity) });
                        }
                    }
                }

                // The constraints and attributes collected above go onto a new column definition,
                // together with the converted name and data type.
                var newColumn = new Omni.ColumnDefinition(colDef.TextRange)
                {
                    Name = ToOmniIdentifier(colDef.NameNode),
                    DataType = ToOmniDataType(colDef.SchemaNode),
                    Constraints = constraints.ToArray(),
                    Attributes = attributes.ToArray()
                };

                return new Omni.AlterTableItem(tableItem.TextRange)
                {
                    Type = Parser.Omni.AlterTableItemType.AddColumnDefinition,
                    Column = newColumn
                };
            }
        }
        else if (tableItem.GetTableItemType() == TableItemType.Computed)
        {
            // For a computed column, Source holds the column name and Target holds the computing
            // expression.
            var computed = tableItem.CheckClause;

            if (computed != null)
            {
                var newColumn = new Omni.ColumnDefinition(computed.TextRange)
                {
                    Name = ToOmniIdentifier(computed.Source),
                    ComputedExpression = ToOmniExpression(computed.Target)!
                };

                return new Omni.AlterTableItem(tableItem.TextRange)
                {
                    Type = Parser.Omni.AlterTableItemType.AddColumnDefinition,
                    Column = newColumn
                };
            }
        }
        else if (tableItem.GetTableItemType() == TableItemType.Constraint)
        {
            // The definition may be null, in which case this branch falls through to the exception
            // at the end of the method.
            var constraint = tableItem.Definition;

            // The local function takes its own constraint parameter, so it can only see the
            // definition that is passed in.
            Omni.TableConstraint CreateConstraint(AlterTableConstraint constraint)
            {
                var constraintType = constraint.GetConstraintType();

                // Invalid constraint types and any types ordered after Unique in the enum are
                // refused at this point, before any node is built.
                if (constraintType is AlterTableConstraintType.Invalid or > AlterTableConstraintType.Unique)
                {
                    throw new ArgumentOutOfRangeException();
                }

                Omni.ForeignKey? fk = null;
                var keyColumns = new List<Omni.DescendableExpression>();

                // Only foreign keys get a ForeignKey node, with the delete and update actions
                // mapped through ToOmniReferentialActionType.
                if (constraint != null && constraint.GetConstraintType() == AlterTableConstraintType.ForeignKey)
                {
                    fk = new Omni.ForeignKey(constraint.TextRange)
                    {
                        NotForReplication = constraint.GetIsClustered(),
                        Columns = constraint.ColumnList.Select(ToOmniIdentifier).ToArray(),
                        References = new Omni.ReferencesClause(constraint.TextRange)
                        {
                            ReferencedTable = ToOmniFullName(constraint.ReferencedTable),
                            ReferencedColumns = constraint.ReferencedColumns.Select(ToOmniIdentifier).ToArray(),
                            DeleteAction = new Omni.ForeignKeyAction(constraint.TextRange)
                            {
                                Type = ToOmniReferentialActionType(constraint.GetDeleteAction())
                            },
                            UpdateAction = new Omni.ForeignKeyAction(constraint.TextRange)
                            {
                                Type = ToOmniReferentialActionType(constraint.GetUpdateAction())
                            }
                        }
                    };
                }

                // Key columns are copied only for primary key and unique constraints; for other
                // kinds the KeyColumns array stays empty.
                var supportedConstraint = constraint.GetConstraintType() is AlterTableConstraintType.PrimaryKey
                        or AlterTableConstraintType.Unique;

                if (supportedConstraint)
                {
                    keyColumns.AddRange(constraint.IndexOptions.Select(ToOmniSortItem));
                }

                var newConstraint = new Omni.TableConstraint(constraint.TextRange);
                // ColumnRef holds the constraint name, the same field ConvertAlterTable writes the
                // name into.
                newConstraint.Name = ToOmniIdentifier(constraint.ColumnRef);
                // FilterExpression maps to the Omni DefaultExpression, and DefaultExpression maps
                // to the Omni CheckExpression, mirroring how ConvertAlterTable stores check
                // expressions.
                newConstraint.DefaultExpression = ToOmniExpression(constraint.FilterExpression);
                newConstraint.CheckExpression = ToOmniExpression(constraint.DefaultExpression);
                newConstraint.ColumnName = ToOmniIdentifier(constraint.IndexColumn);
                newConstraint.ForeignKey = fk;
                newConstraint.Type = constraint.GetConstraintType() switch
                {
                    AlterTableConstraintType.Check => Parser.Omni.TableConstraintType.Check,
                    AlterTableConstraintType.ForeignKey => Parser.Omni.TableConstraintType.ForeignKey,
                    AlterTableConstraintType.PrimaryKey => Parser.Omni.TableConstraintType.PrimaryKey,
                    AlterTableConstraintType.Unique => Parser.Omni.TableConstraintType.Unique,
                    AlterTableConstraintType.Default => Parser.Omni.TableConstraintType.Default,
                    _ => throw new ArgumentOutOfRangeException("ConstraintType",
                        constraint.GetConstraintType(), null)
                };
                newConstraint.KeyColumns = keyColumns.ToArray();

                return newConstraint;
            }

            // A constraint item without a definition does not return here.
            if (constraint != null)
            {
                return new Omni.AlterTableItem(tableItem.TextRange)
                {
                    Type = Parser.Omni.AlterTableItemType.AddTableConstraintDefinition,
                    Constraint = CreateConstraint(constraint)
                };
            }
        }

        // Reached for period items, for unsupported kinds, and for items whose inner node is null.
        throw new Exception("not implemented");
    }

    /// <summary>
    /// Returns one T-SQL trigger statement, or an empty array for null input. The target table goes
    /// into Options, the body statements are transpiled one by one, and each event becomes a
    /// TriggerEvent2 in Columns.
    /// </summary>
    internal TriggerStatement2[] ConvertAlterTrigger(Omni.AlterTrigger? alterTrigger)
    {
        if (alterTrigger == null)
        {
            return Array.Empty<TriggerStatement2>();
        }

        var result = new TriggerStatement2(alterTrigger.TextRange);
        result.Name = ToInternalFullName(alterTrigger.Name);
        result.Options = ToInternalFullName(alterTrigger.TableName);
        // Unknown scopes fall back to Object, the same default that ToOmniAlterTrigger uses in the
        // other direction.
        result.SetOnType(alterTrigger.On switch
        {
            Parser.Omni.TriggerOnType.Object => TriggerOnType.Object,
            Parser.Omni.TriggerOnType.Database => TriggerOnType.Database,
            Parser.Omni.TriggerOnType.AllServer => TriggerOnType.AllServer,
            _ => TriggerOnType.Object
        });
        // Omni Before maps to T-SQL For, and ToOmniAlterTrigger maps For back to Before, so the
        // timing survives a round trip.
        result.SetTriggerType(alterTrigger.Time switch
        {
            Parser.Omni.TriggerActionTime.Before => TriggerType.For,
            Parser.Omni.TriggerActionTime.After => TriggerType.After,
            Parser.Omni.TriggerActionTime.InsteadOf => TriggerType.InsteadOf,
            _ => TriggerType.Invalid
        });

        var transactResult = result;
        var body = alterTrigger.Body;

        // A single Omni statement may transpile into several T-SQL statements; all of them are
        // added in order.
        if (body is { Length: > 0 })
        {
            foreach (var item in body)
            {
                foreach (var bodyStatement in TranspileStatements(item))
                {
                    transactResult.Statements.Add(bodyStatement);
                }
            }
        }

        // Each event gets its own TriggerEvent2 with the trigger's text range; unknown events
        // become Invalid rather than being dropped.
        var events = alterTrigger.Events;

        if (events is { Length: > 0 })
        {
            foreach (var @event in events)
            {
                var triggerEvent = new TriggerEvent2(alterTrigger.TextRange);
                triggerEvent.SetEventType(@event switch
                {
                    Parser.Omni.TriggerEventType.Insert => TriggerEventType.Insert,
                    Parser.Omni.TriggerEventType.Update => TriggerEventType.Update,
                    Parser.Omni.TriggerEventType.Delete => TriggerEventType.Delete,
                    _ => TriggerEventType.Invalid
                });
                transactResult.Columns.Add(triggerEvent);
            }
        }

        // The result is always a one-element array when the input is not null.
        return new[] { transactResult };
    }

    /// <summary>
    /// Rebuilds an Omni ALTER TRIGGER from the T-SQL statement, reading the same fields that
    /// ConvertAlterTrigger writes.
    /// </summary>
    internal Omni.AlterTrigger ToOmniAlterTrigger(TriggerStatement2 alterTrigger)
    {
        var result = new Omni.AlterTrigger(alterTrigger.TextRange);
        result.Name = ToOmniFullName(alterTrigger.Name);
        // A trigger without Options, such as one scoped to a database or the server, gets a null
        // table name.
        result.TableName = alterTrigger.Options == null ? null : ToOmniFullName(alterTrigger.Options);
        result.On = alterTrigger.GetOnType() switch
        {
            TriggerOnType.Object => Parser.Omni.TriggerOnType.Object,
            TriggerOnType.Database => Parser.Omni.TriggerOnType.Database,
            TriggerOnType.AllServer => Parser.Omni.TriggerOnType.AllServer,
            _ => Parser.Omni.TriggerOnType.Object
        };
        // Body statements are converted one to one, so their number and order are kept.
        result.Body = alterTrigger.Statements.Select(ConvertStatement2).ToArray();
        // An Invalid trigger type stays Invalid, while any other unmapped type falls back to
        // After.
        result.Time = alterTrigger.GetTriggerType() switch
        {
            TriggerType.Invalid => Parser.Omni.TriggerActionTime.Invalid,
            TriggerType.For => Parser.Omni.TriggerActionTime.Before,
            TriggerType.After => Parser.Omni.TriggerActionTime.After,
            TriggerType.InsteadOf => Parser.Omni.TriggerActionTime.InsteadOf,
            _ => Parser.Omni.TriggerActionTime.After
        };
        // Events are read from Columns, where ConvertAlterTrigger stores them.
        result.Events = alterTrigger.Columns.Select(obj => obj.GetEventType() switch
        {
            TriggerEventType.Insert => Parser.Omni.TriggerEventType.Insert,
            TriggerEventType.Update => Parser.Omni.TriggerEventType.Update,
            TriggerEventType.Delete => Parser.Omni.TriggerEventType.Delete,
            _ => Parser.Omni.TriggerEventType.Invalid
        }).ToArray();
        return result;
    }

    /// <summary>
    /// Converts the view's SELECT and sets it as the source only when the conversion yields exactly
    /// one statement; zero or several leave Source null. A null view gives an empty array.
    /// </summary>
    internal FlaggedStatement5[] ConvertAlterView(Omni.AlterView? alterView)
    {
        if (alterView == null)
        {
            return [];
        }

        var select = ToInternalSelect(alterView.Select);

        var result = new FlaggedStatement5[1];

        // The view name is stored in Target and the query in Source; ToOmniAlterView reads back
        // the same two fields.
        result[0] = new FlaggedStatement5(alterView.TextRange)
        {
            Target = ToInternalFullName(alterView.Name),
            Source = select.Length == 1 ? select[0] : null
        };

        return result;
    }

    /// <summary>
    /// Rebuilds the Omni view from Target (the name) and Source (the query), the reverse of
    /// ConvertAlterView.
    /// </summary>
    internal Omni.AlterView ToOmniAlterView(FlaggedStatement5 alterView)
    {
        var result = new Omni.AlterView(alterView.TextRange);
        result.Name = ToOmniFullName(alterView.Target);
        result.Select = ToOmniSelect(alterView.Source);
        return result;
    }

    /// <summary>
    /// Maps an assignment target to Operand and its value to Expression; ToOmniAssignment reads the
    /// same two fields.
    /// </summary>
    internal AliasedExpression2 ConvertAssignment(Omni.AssignmentExpression assignmentExpression)
    {
        var result = new AliasedExpression2(assignmentExpression.TextRange);
        result.Operand = ToTsqlIdentifier(assignmentExpression.Target);
        result.Expression = TranslateExpression(assignmentExpression.Expression);
        return result;
    }

    /// <summary>
    /// The reverse of ConvertAssignment; a missing operand or expression is handed on to the
    /// conversion helpers unchanged.
    /// </summary>
    internal Omni.AssignmentExpression ToOmniAssignment(AliasedExpression2 assignmentExpression)
    {
        var result = new Omni.AssignmentExpression(assignmentExpression.TextRange);
        result.Target = ToOmniIdentifier(assignmentExpression.Operand);
        result.Expression = ToOmniExpression(assignmentExpression.Expression);
        return result;
    }

    /// <summary>
    /// Produces one SET statement for a local variable. The target must be a bare name or an
    /// identifier; any other target throws TranspilationNotImplementedException.
    /// </summary>
    internal SetStatement[] ConvertAssignmentStatement(Omni.AssignmentStatement assignmentStatement)
    {
        // A FullName is accepted only when all three parent parts are null, meaning it is a single
        // unqualified name that can be read as a variable.
        var variableName = assignmentStatement.Target switch
        {
            Omni.FullName fn when fn is { Parent: null, Parent2: null, Parent3: null } => ToVariableReference(fn.Obj),
            Omni.Identifier id => ToVariableReference(id),
            _ => null
        };
        var variableName1 = variableName;

        if (variableName1 == null)
        {
            throw new TranspilationNotImplementedException("could not convert assignment target", "not supported");
        }

        // The statement is marked as a plain assignment to a local variable. The variable is
        // stored in LanguageLiteral and the value in AnsiNullsOption, the fields this node uses
        // for these parts.
        var assignment = new SetStatement(assignmentStatement.TextRange);
        assignment.SetSetKind(SetType.LocalVarOperation);
        assignment.SetAssignmentKind(AssignmentOperatorType.Assignment);
        assignment.LanguageLiteral = variableName1;
        assignment.AnsiNullsOption = TranslateExpression(assignmentStatement.Expression);

        return new[] { assignment };
    }

    /// <summary>
    /// Sets the Omni type from the T-SQL data type; the remaining details are copied by
    /// FillOmniDataType. Derived converters can override this method.
    /// </summary>
    protected virtual Omni.DataTypeDefinition ToOmniDataType(DataTypeReference dataType)
    {
        var result = new Omni.DataTypeDefinition(dataType.TextRange)
        {
            Type = ToOmniType(dataType.GetDataType())
        };

        // FillOmniDataType runs after the type is set, so it works on a definition whose Type is
        // already assigned.
        FillOmniDataType(dataType, result);
        return result;
    }
}
