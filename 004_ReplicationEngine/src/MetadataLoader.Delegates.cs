/*
 * The members of MetadataLoader.DelegateCache that the loader's queries pass as
 * delegates and that no file held; each is the one-line test or projection its caller names.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Siard;
using ReplicationEngine.Options;
using Util.Extensions;

public sealed partial class MetadataLoader
{
    private sealed partial class DelegateCache
    {
        internal bool IsNotDelta(ReplicationTable table) => table.GetDataCopying() != DataCopying.Delta;

        /// <summary>
        /// Tables with a warm cut-off take only part of their rows.
        /// </summary>
        internal bool NeedsPartialCopy(ReplicationTable table) => table.HasCutOffWarmColumns();

        internal (QualifiedName, IEnumerable<string>) GetNameWithColumns(ReplicationTable table) =>
            (table.GetSourceName(), table.GetSourceComparisonKey());

        internal bool IsLoopingForeignKey(global::ForeignKeyDefinition foreignKey) => foreignKey.IsSelfReferencing;

        internal string GetShortName(QualifiedName name) => name.Name;

        /// <summary>
        /// A source database that declares a character set other than the default one.
        /// </summary>
        internal bool HasCharsetSetting(IDatabase database) =>
            database.Info.Charset.HasContent() && database.Info.Charset != ResourceStrings.GetString(-1948799177);

        internal bool IsNotComputed(TableColumn column) => !column.IsComputed;

        internal ColumnDataType GetColumnDataType2(TableColumn column) => column.DataType;

        /// <summary>
        /// Source columns of a user-defined type, which PostgreSQL hands over as text only row by
        /// row.
        /// </summary>
        internal bool IsSpecialType(ColumnDefinition column) =>
            column.SourceColumn2?.DataType?.ColumnType == ColumnType.UserDefinedType;

        internal bool HasName(ValueHolder<string> holder) => holder.GetValue().HasContent();

        internal string NameOf(ValueHolder<string> holder) => holder.GetValue();

        internal bool HasDuplicates(IGrouping<string, string> group) => group.Count() > 1;

        /// <summary>
        /// A selected column without a target name.
        /// </summary>
        internal bool HasBlankAlias(ColumnDefinition column) => column.GetDataType().IsNullOrWhiteSpace();

        internal string GetColumnKey(ColumnDefinition column) => column.GetColumnName();

        internal TableColumn GetTableColumn2(ColumnDefinition column) => column.TargetColumn2;

        internal bool HasOutputName(ColumnDefinition column) => column.GetDataType().HasContent();

        internal bool IsTableReusable(ReplicationTable table) => table.IsSelected();

        internal DirectTableWriterInfo.ColumnInfo ToSiardColumnInfo(SiardColumn column) =>
            new() { Name = column.Name, Index = column.ColumnIndex, LobFolder = column.LobFolder };

        internal QualifiedName GetConstraintName(TableFkInfo info) => info.ConstraintName;

        internal bool NeedsIndexes(ReplicationTable table) => table.GetCreateIndexes();

        internal bool RequiresDeferredSetup(ReplicationTable table) => table.GetCreateForeignKeys();

        internal QualifiedName GetForeignTableName2(TableFkInfo info) => info.ForeignTableName;
    }
}
