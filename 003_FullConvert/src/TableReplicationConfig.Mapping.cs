/*
 * How a table is prepared for a run (PrepareForOperation: statuses and figures reset, the project's
 * options copied onto tables not mapped by hand) and mapped to its target (MapToTarget: the target
 * name, and one CustomizedColumn per source column with the target column it becomes; a table
 * mapped by hand keeps its columns and only binds them to the source and target). ApplyForeignKeyTypes
 * then gives each foreign-key column the target type of the column it references.
 */
#nullable disable

using System;
using System.Collections.Generic;
using System.Linq;

using Meta;
using Meta.Interfaces;
using Meta.Model;

using MetaAdapter;

using ReplicationEngine;
using ReplicationEngine.Options;

using Util;
using Util.Extensions;

public sealed partial class TableReplicationConfig
{
    public void PrepareForOperation(ReplicationProjectType projectType, ReplicationOperation operation, ReplicationOptionsViewModel options)
    {
        Status.Reset();
        targetStats = new TableStats();
        // Compared-diff replication and recovery work from the previous comparison's figures.
        if (operation is not (ReplicationOperation.ComparedDiffReplication or ReplicationOperation.Recovery))
        {
            sourceStats = new TableStats();
        }

        mergedSourceWhere = mergedTargetWhere = null;
        PartitionSourceWhere = PartitionTargetWhere = null;

        if (!ManuallyMapped)
        {
            TableCreation = options.TableCreation;
            DataCopying = options.DataCopying;
            CreateIndexes = options.CreateIndexes;
            CreateForeignKeys = options.CreateForeignKeys;
            dataValidation = options.GetDataValidation();
            tableIndexing = options.GetTableIndexing();
        }

        // Replication never creates or changes the target's structure.
        if (projectType.HasReplication())
        {
            TableCreation = TableCreation.ExpectExisting;
            CreateIndexes = CreateForeignKeys = false;
            useComputeExpressions = false;
        }
    }

    public void MapToTarget(ReplicationProjectType projectType, ReplicationOptionsViewModel options, IDatabase source, IDatabase target, ConversionRequest request)
    {
        try
        {
            Table sourceTable = source.FindTable(Name);
            if (sourceTable is null)
            {
                return;
            }

            tableComment = sourceTable.Comment;
            bool targetExists = TableCreation == TableCreation.ExpectExisting || !projectType.HasConversion();

            if (!ManuallyMapped)
            {
                TargetName = ResolveTargetName(Name, source, target, options, true);
            }

            Table targetTable = targetExists ? target.FindTableExisting(TargetName, Name.Parent) : null;
            if (targetTable is not null)
            {
                TargetName = targetTable.Name;
            }

            if (ManuallyMapped)
            {
                BindMappedColumns(sourceTable, targetTable, target);
            }
            else
            {
                MapColumns(sourceTable, targetTable, targetExists, options, source, target);
            }
        }
        catch (Exception ex)
        {
            // One table that can't be mapped does not stop the others.
            Util.Helper.DebugLog(ex, Name?.ToString(), null);
        }
    }

    /// <summary>
    /// Builds the columns again from the source table. Columns the user deselected stay deselected,
    /// user-defined columns are kept, and with an existing target each column binds to the target
    /// column of its name (a column the target lacks is deselected).
    /// </summary>
    private void MapColumns(Table sourceTable, Table targetTable, bool targetExists, ReplicationOptionsViewModel options, IDatabase source, IDatabase target)
    {
        var deselected = columns.Where(static c => !c.Selected).Select(static c => c.Name).ToHashSet(StringComparer.OrdinalIgnoreCase);
        var userDefined = columns.Where(static c => c.IsUserDefinedColumn()).ToArray();
        var mapper = new DataTypeMapper(source.Engine, target.Engine, null);
        var usedNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        bool identityAssigned = false;

        ClearColumns();
        foreach (TableColumn sourceColumn in sourceTable.Columns)
        {
            var column = new CustomizedColumn(sourceColumn.Name)
            {
                Selected = !deselected.Contains(sourceColumn.Name),
                SourceColumn = sourceColumn,
                OriginalColumn = sourceColumn
            };

            if (targetExists)
            {
                column.TargetColumn = targetTable?.FindColumn(target.ApplyCasing(sourceColumn.Name, source.IsCaseSensitiveIdentifier(sourceColumn.Name), options.GetNameCasing()))
                                      ?? targetTable?.FindColumn(sourceColumn.Name);
                column.Selected &= column.TargetColumn is not null && !column.TargetColumn.IsComputed;
                column.TargetName = column.TargetColumn?.Name ?? sourceColumn.Name;
            }
            else
            {
                string targetName = target.ApplyCasing(target.Sanitized(sourceColumn.Name, -1, MetadataObjectType.Column), source.IsCaseSensitiveIdentifier(sourceColumn.Name), options.GetNameCasing());
                // Two source names that sanitize to one target name get a numbered second one.
                for (int i = 2; !usedNames.Add(targetName); i++)
                {
                    targetName = $"{targetName}{i}";
                }

                TableColumn targetColumn = Creator.NewColumn(target.Engine, targetName);
                targetColumn.DataType = mapper.GetTargetDataType(sourceColumn.DataType, target, null);
                targetColumn.NotNull = options.GetNullabilityMode() switch
                {
                    Nullability.Null => false,
                    Nullability.NotNull => true,
                    _ => sourceColumn.NotNull
                };
                // SQL Server-family targets allow one identity column per table.
                targetColumn.Incrementing = !identityAssigned && sourceColumn.Incrementing;
                identityAssigned |= targetColumn.Incrementing && target.Engine.Type.IsSqlServerEngine();
                targetColumn.IncrementingSeed = sourceColumn.IncrementingSeed;
                targetColumn.Comment = sourceColumn.Comment;
                targetColumn.CharacterSet = sourceColumn.CharacterSet;
                targetColumn.CaseSpecific = sourceColumn.CaseSpecific;
                if (GetUseComputeExpressions())
                {
                    targetColumn.IsComputed = sourceColumn.IsComputed;
                    targetColumn.ComputeExpression = sourceColumn.ComputeExpression;
                }
                else
                {
                    // Without compute expressions a computed column is not written.
                    column.Selected &= !sourceColumn.IsComputed;
                }

                column.TargetColumn = targetColumn;
                column.TargetName = targetName;
                column.TargetDataTypeName = targetColumn.DataType?.TypeName ?? targetColumn.DataType?.ToString();
                column.TargetPrecision = targetColumn.DataType?.Precision ?? -1;
                column.TargetScale = targetColumn.DataType?.Scale ?? -1;
                column.TargetNotNull = targetColumn.NotNull;
                column.TargetIncrementing = targetColumn.Incrementing;
            }

            AddColumn(column);
        }

        foreach (var column in userDefined)
        {
            column.TargetColumn = NewTargetColumn(column, target);
            AddColumn(column);
        }
    }

    /// <summary>A table mapped by hand keeps its columns; they are bound to the source columns of their names and to target columns.</summary>
    private void BindMappedColumns(Table sourceTable, Table targetTable, IDatabase target)
    {
        foreach (var column in columns)
        {
            if (!column.IsUserDefinedColumn())
            {
                column.SourceColumn = sourceTable.FindColumn(column.Name);
                column.OriginalColumn = column.SourceColumn;
            }

            column.TargetColumn = targetTable?.FindColumn(column.TargetName ?? column.Name) ?? NewTargetColumn(column, target);
        }
    }

    /// <summary>A target column built from the stored target settings of a column.</summary>
    /// <summary>
    /// The name a source table gets on the target: sanitized and cased for the target engine, and
    /// (with withSchema) placed in the target's default schema when it names no schema.
    /// </summary>
    public static QualifiedName ResolveTargetName(QualifiedName sourceName, IDatabase source, IDatabase target, ReplicationOptionsViewModel options, bool withSchema)
    {
        QualifiedName name = target.ApplyCasing(target.Sanitized(sourceName.WithoutDatabaseAlias()), options.GetNameCasing());
        if (withSchema && !name.HasParent() && target.DefaultSchema.HasContent())
        {
            name = name.WithParent(target.DefaultSchema);
        }
        return name;
    }

    /// <summary>
    /// The CREATE TABLE statement of the table's target columns under the given name. A MySQL-family
    /// target takes an auto-increment column only with a key on it, so there the column also gets
    /// the engine's temporary key (the DropMySqlTempIndexes stage drops it once an index of the
    /// table starts with the column).
    /// </summary>
    public string BuildCreateTableSql(IDatabase target, QualifiedName name)
    {
        Table table = target.NewTable(name);
        table.AddColumn(GetTargetTableColumns());
        string sql = table.GetSql(target, true);
        TableColumn incrementing = GetTargetTableColumns().FirstOrDefault(static c => c.Incrementing);
        return target.Engine is Meta.Engines.MySqlEngine engine && incrementing is not null
            ? sql.Insert(sql.LastIndexOf(" )", StringComparison.Ordinal), $",{Environment.NewLine}KEY {target.Expanded(engine.AutoIncrementIndexName(name))} ({target.Expanded(incrementing.Name)})")
            : sql;
    }

    /// <summary>A table is mapped once its selected columns have target columns.</summary>
    public bool IsMappingAllowed(ReplicationProjectType projectType, ReplicationOptionsViewModel options) => GetTargetTableColumns().Length > 0;

    /// <summary>What the source reader selects for each selected column: its name, expanded for the source engine.</summary>
    public IEnumerable<string> GetSourceColumnExpressions(IDatabase source) => GetSourceTableColumns().Select(c => source.Expanded(c.Name));

    private static TableColumn NewTargetColumn(CustomizedColumn column, IDatabase target)
    {
        TableColumn targetColumn = Creator.NewColumn(target.Engine, column.TargetName ?? column.Name);
        if (column.TargetDataTypeName.HasContent())
        {
            targetColumn.ParseTypeName(column.TargetDataTypeName);
        }
        else if (column.SourceColumn?.DataType is not null)
        {
            targetColumn.DataType = column.SourceColumn.DataType;
        }
        if (targetColumn.DataType is not null)
        {
            targetColumn.DataType.Precision = column.TargetPrecision;
            targetColumn.DataType.Scale = column.TargetScale;
        }
        targetColumn.NotNull = column.TargetNotNull;
        targetColumn.Incrementing = column.TargetIncrementing;
        targetColumn.Comment = column.GetComment();
        return targetColumn;
    }

    /// <summary>
    /// Gives each foreign-key column the target type of the column it references, so both sides of
    /// the key match on the target. Tables mapped by hand or kept as they are on the target, and
    /// keys to tables outside the given set, are left alone.
    /// </summary>
    public void ApplyForeignKeyTypes(TableReplicationConfig[] tables)
    {
        if (ManuallyMapped || TableCreation == TableCreation.ExpectExisting || constraints.Count == 0)
        {
            return;
        }

        foreach (ColumnMapping foreignKey in constraints)
        {
            TableReplicationConfig foreignTable = tables.FirstOrDefault(t => t.Name == foreignKey.ForeignTableName);
            if (foreignTable is null)
            {
                continue;
            }

            for (int i = 0; i < foreignKey.SourceForeignColumns.Length && i < foreignKey.SourceColumns.Length; i++)
            {
                CustomizedColumn column = FindColumnByName(foreignKey.SourceColumns[i]);
                CustomizedColumn referenced = foreignTable.FindColumnByName(foreignKey.SourceForeignColumns[i]);
                if (column is null || referenced is null || !referenced.TargetDataTypeName.HasContent()
                    || column.TargetDataTypeName.EqualsSimple(referenced.TargetDataTypeName))
                {
                    continue;
                }

                column.TargetDataTypeName = referenced.TargetDataTypeName;
                column.TargetArrayDataTypeName = referenced.TargetArrayDataTypeName;
                column.TargetPrecision = referenced.TargetPrecision;
                column.TargetScale = referenced.TargetScale;
                if (column.TargetColumn is not null && referenced.TargetColumn?.DataType is not null)
                {
                    column.TargetColumn.DataType = referenced.TargetColumn.DataType;
                }
            }
        }
    }
}
