/*
 * The planner's small predicates and selectors, which its parts pass as method groups
 * (DelegateCache.Instance.X): which tables, columns, indexes and keys a stage takes, and the names
 * it reads from them. Each is one expression over the item it is given.
 */
#nullable disable

using System.Linq;

using Meta;
using Meta.Interfaces;
using Meta.Model;

using ReplicationEngine;
using ReplicationEngine.Options;

using Util.Extensions;

using TableStateSnapshot = (TableReplicationConfig Table, Meta.QualifiedName TargetName, bool ManuallyMapped, ReplicationEngine.TableCreationStatus Status, ReplicationEngine.Options.TableCreation TableCreation, System.Collections.Immutable.ImmutableArray<CustomizedColumn> Columns);

public sealed partial class ReplicationPlanner
{
    private sealed class DelegateCache
    {
        public static readonly DelegateCache Instance = new();

        #region Tables

        internal bool IsMappingAvailable(TableReplicationConfig table) => table != null;

        internal bool IsMappingPresent(TableReplicationConfig table) => table != null;

        internal QualifiedName GetTableName(TableReplicationConfig table) => table.Name;

        internal void SelectTable(TableReplicationConfig table) => table.SetIsSelected(true);

        /// <summary>A load run with no table selected takes every table: each is marked selected (foreign keys link selected tables only).</summary>
        internal void SelectTableForLoad(TableReplicationConfig table) => table.SetIsSelected(true);

        internal bool HasTargetName(QualifiedName name) => QualifiedNameExtensions.HasContent(name);

        internal bool ShouldQualifyTarget(TableReplicationConfig table) => table.TargetName?.Parent.HasContent() == true;

        internal bool IsRecreateTable(TableReplicationConfig table) => table.TableCreation == TableCreation.Recreate;

        internal bool IsExpectingExisting(TableReplicationConfig table) => table.TableCreation == TableCreation.ExpectExisting;

        internal bool HasDataCopyMode(TableReplicationConfig table) => table.DataCopying != DataCopying.None;

        internal bool IsDataCopyEnabled(TableReplicationConfig table) => table.DataCopying != DataCopying.None;

        internal bool IsDeltaCopy(TableReplicationConfig table) => table.DataCopying == DataCopying.Delta;

        internal bool HasSourceFilter(TableReplicationConfig table) => table.SourceWhereClause.HasContent() || table.HasCutOffWarmRange() || table.HasCutOffHotRange();

        /// <summary>A cut-off column with a hot value: the table is split into its hot and warm rows.</summary>
        internal bool HasBothFilters(TableReplicationConfig table) => table.HasCutOffHotRange();

        internal bool ShouldCreateIndexes(TableReplicationConfig table) => table.CreateIndexes;

        internal bool ShouldCreateForeignKeys(TableReplicationConfig table) => table.CreateForeignKeys;

        /// <summary>A selected table that was created or found on the target.</summary>
        internal bool IsActiveAndUsable(TableReplicationConfig table) => table.GetIsSelected() && table.Status.OriginalOrReservedDesign();

        internal QualifiedName GetMappingTargetName(TableReplicationConfig table) => table.TargetName;

        /// <summary>A table read in more than one partition.</summary>
        internal bool HasRemainingColumns(TableReplicationConfig table) => table.GetPartitionCount() > 1;

        internal int CountColumns(TableReplicationConfig table) => table.GetPartitionCount();

        /// <summary>One step per partition a table is read in.</summary>
        internal int GetColumnTotal(TableReplicationConfig table) => table.GetPartitionCount();

        internal bool HasUsableIncrementingColumn(TableReplicationConfig table) => table.GetActiveColumns().Any(static c => c.TargetIncrementing);

        internal bool HasCreatedIncrementingColumn(TableReplicationConfig table) =>
            table.TableCreation == TableCreation.Recreate && table.GetActiveColumns().Any(static c => c.TargetIncrementing);

        internal bool IsExportable(IDatabase database) => database is IExportDatabase { ShouldExport: true };

        #endregion

        #region Names

        internal bool IsUnnamedWithParent(QualifiedName name) => !name.Name.HasContent() && name.Parent.HasContent();

        internal string GetParent(QualifiedName name) => name.Parent;

        #endregion

        #region Columns

        internal string GetTargetDataTypeName(CustomizedColumn column) => column.TargetDataTypeName;

        internal string GetSourceColumnName(CustomizedColumn column) => column.Name;

        internal string GetTargetColumnName(CustomizedColumn column) => column.TargetName;

        internal string GetColumnNameText(CustomizedColumn column) => column.Name;

        internal string GetTargetColumnLabel(CustomizedColumn column) => column.TargetName;

        internal bool IsStoredColumn(TableColumn column) => !column.IsComputed || column.IsPersisted;

        internal ColumnDataType GetColumnDataType(TableColumn column) => column.DataType;

        internal bool HasUnknownColumnType(TableColumn column) => column.DataType is null || column.DataType.ColumnType == default;

        #endregion

        #region Indexes and keys

        internal bool IsUniqueIndex(Meta.Model.Index index) => index.IsUnique || index.IsPrimary;

        internal string GetIndexName(Meta.Model.Index index) => index.Name;

        internal bool IsIndexNotExcluded(Meta.Model.Index index) => !index.FullText;

        /// <summary>A foreign key that is enabled on the source: the ones carried to the target.</summary>
        internal bool IsTrustedCheckConstraint(Constraint constraint) => constraint.Type == ConstraintType.ForeignKey && !constraint.Disabled;

        internal bool IsSelfReferencingKey(ColumnMapping foreignKey) => foreignKey.IsSelfReferencing;

        internal bool IsSelfReferencingRelation(ColumnMapping foreignKey) => foreignKey.IsSelfReferencing;

        internal string[] GetSourceColumns(ColumnMapping foreignKey) => foreignKey.SourceColumns;

        #endregion

        #region Snapshots of the intermediate migration

        internal void ResetToRecreate(TableStateSnapshot snapshot) => snapshot.Table.TableCreation = TableCreation.Recreate;

        /// <summary>Keeps the table's columns aside, so the run can put them back.</summary>
        internal void CacheColumns(TableReplicationConfig table) => table.ColumnArray = table.GetColumns();

        internal void RestoreTargetName(TableStateSnapshot snapshot) => snapshot.Table.TargetName = snapshot.TargetName;

        /// <summary>For the second pass the columns keep the names they got in the intermediate table.</summary>
        internal void ApplyColumnTargets(TableStateSnapshot snapshot) =>
            snapshot.Columns.Where(static c => c.SourceColumn != null).ToList().ForEach(static c => c.TargetName = c.SourceColumn.Name);

        /// <summary>After the hot/warm copy a table returns to cold storage and to its filter without the cut-off.</summary>
        internal void CopyPendingBuffer(TableReplicationConfig table)
        {
            table.SetStorageTemperature(Meta.FileStorage.StorageTemperature.Cold);
            table.MergedSourceWhere = table.ActiveWhereClause;
        }

        #endregion
    }
}
