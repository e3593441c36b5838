/*
 * Compares two row streams sorted by the same key in one merge pass. Source-only rows go to
 * deleted files, target-only rows go to added files, and matching rows whose values differ go to
 * changed files. Each kind is spread round-robin over one or more parallel writers while counts
 * are kept. Alongside sit a replication request record that builds a text description from its
 * parts, a settings page that hides options after its base sets visibility, a table-and-alias
 * record, and an index definition that reads older plain column-name JSON into column specs with
 * sort directions.
 */
using System;
using System.Linq;
using System.Text;
using System.Text.Json.Serialization;
using System.Threading;
using Meta;
using Meta.Model;
using ReplicationEngine.Diff;
using Util;
using Util.Extensions;
using Util.Helpers;
using Helper = Util.Helper;

/// <summary>
/// Plain get/set pairs over nullable fields; nothing here checks that any part is set before
/// BuildDescription or ToString runs.
/// </summary>
public sealed record ReplicationRequest2 {
    private ConnectionTarget source;
    private StringRecord target;
    private NamePath mapping;
    private RowTemplate filter;
    private String sourceName;
    private String targetName;
    private String schemaName;
    private String ownerName;
    private String tableName;
    private String timestamp;
    /// <summary>
    /// The timestamp is taken once, from the local clock at construction, and stays fixed unless
    /// SetTimestamp replaces it.
    /// </summary>
    public ReplicationRequest2() {
        SetTimestamp(Helper.DbDateTime(DateTime.Now, true));
    }
    public ConnectionTarget GetSource() {
        return source;
    }
    public void SetSource(ConnectionTarget value) {
        source = value;
    }
    public StringRecord GetTarget() {
        return target;
    }
    public void SetTarget(StringRecord value) {
        target = value;
    }
    public NamePath GetMapping() {
        return mapping;
    }
    public void SetMapping(NamePath value) {
        mapping = value;
    }
    public RowTemplate GetFilter() {
        return filter;
    }
    public void SetFilter(RowTemplate value) {
        filter = value;
    }
    public String GetSourceName() {
        return sourceName;
    }
    public void SetSourceName(String value) {
        sourceName = value;
    }
    public String GetTargetName() {
        return targetName;
    }
    public void SetTargetName(String value) {
        targetName = value;
    }
    public String GetSchemaName() {
        return schemaName;
    }
    public void SetSchemaName(String value) {
        schemaName = value;
    }
    public String GetOwnerName() {
        return ownerName;
    }
    public void SetOwnerName(String value) {
        ownerName = value;
    }
    public String GetTableName() {
        return tableName;
    }
    public void SetTableName(String value) {
        tableName = value;
    }
    public String GetTimestamp() {
        return timestamp;
    }
    public void SetTimestamp(String value) {
        timestamp = value;
    }
    public String BuildDescription(String comment) {
        String commentBlock;
        // Each ?. call yields null when that part is unset, and string concatenation treats null
        // as empty, so a missing part simply drops out of the description.
        String targetText = GetTarget()?.Describe();
        String sourceText = GetSource()?.FormatQualifiedPath();
        String mappingText = GetMapping()?.FormatParts();
        String filterText = GetFilter()?.BuildStatement();
        commentBlock = String.Empty;
        // The comment must not be null, since it is trimmed. A blank or whitespace-only comment
        // leaves the comment block empty, so no surrounding text is added for it.
        if (comment.Trim().Length > 0) {
            commentBlock = ResourceStrings.GetString(-1948835398) + comment + ResourceStrings.GetString(-1948835414);
        }
        // OwnerName is not part of this description, though ToString includes it. The assembly
        // version is embedded, so the text records which build produced it.
        return ResourceStrings.GetString(-1948835493) + GetTimestamp()
            + ResourceStrings.GetString(-1948835524) + GetSourceName()
            + ResourceStrings.GetString(-1948835547) + GetSchemaName()
            + ResourceStrings.GetString(-1948834097) + GetTargetName()
            + ResourceStrings.GetString(-1948834068) + GetTableName()
            + ResourceStrings.GetString(-1948834163) + Helper.AssemblyFullVersion
            + ResourceStrings.GetString(-1948834130) + commentBlock
            + ResourceStrings.GetString(-1948834214) + sourceText + targetText + mappingText + filterText
            + ResourceStrings.GetString(-1948834228);
    }
    /// <summary>
    /// The record's compiler-generated ToString calls this to list members. It reads through the
    /// getters, so null parts print as empty, and it returns true to signal that members were
    /// appended.
    /// </summary>
    private Boolean PrintMembers(StringBuilder builder) {
        builder.Append(ResourceStrings.GetString(-1948834199));
        builder.Append((Object)GetSource());
        builder.Append(ResourceStrings.GetString(-1948834274));
        builder.Append((Object)GetTarget());
        builder.Append(ResourceStrings.GetString(-1948834291));
        builder.Append((Object)GetMapping());
        builder.Append(ResourceStrings.GetString(-1948834244));
        builder.Append((Object)GetFilter());
        builder.Append(ResourceStrings.GetString(-1948834260));
        builder.Append(GetSourceName());
        builder.Append(ResourceStrings.GetString(-1948833825));
        builder.Append(GetTargetName());
        builder.Append(ResourceStrings.GetString(-1948833851));
        builder.Append(GetSchemaName());
        builder.Append(ResourceStrings.GetString(-1948833812));
        builder.Append(GetOwnerName());
        builder.Append(ResourceStrings.GetString(-1948833897));
        builder.Append(GetTableName());
        builder.Append(ResourceStrings.GetString(-1948833861));
        builder.Append(GetTimestamp());
        return true;
    }
}

internal sealed class TableDiffer : DiffOperation {
    /// <summary>
    /// Sets how many writers each diff kind gets; zero or negative values are raised to one.
    /// </summary>
    private Int32 maxDegreeOfParallelism;
    public TableDiffer(String connectionId, DiffTableMetadata diff, Int32 maxDegreeOfParallelism) : base(connectionId, diff) {
        this.maxDegreeOfParallelism = maxDegreeOfParallelism;
    }
    /// <summary>
    /// Both readers must yield rows in the order rowComparer defines, because the merge only ever
    /// advances the side that sorts first. readerA supplies source values and readerB supplies
    /// target values.
    /// </summary>
    public void CompareTables(DiffDataReader readerA, DiffDataReader readerB, CancellationToken cancellationToken) {
        Int64 changedCount;
        // For example, a value of 4 opens 4 deleted, 4 added and 4 changed writers, and a value of
        // 0 opens one of each.
        Int32 slices = Math.Max(1, maxDegreeOfParallelism);
        DiffFileWriter[] deletedWriters = new DiffFileWriter[slices];
        DiffFileWriter[] addedWriters = new DiffFileWriter[slices];
        Boolean hasA, hasB;
        Span<Object> valuesA, valuesB;
        Int32 comparison;
        DiffFileWriter[] changedWriters = new DiffFileWriter[slices];
        try {
            for (Int32 slice = 0; slice < slices; slice++) {
                // Slice numbers run 1..N when there are several slices and are 0 for a single one.
                // The number is set before that slice's three writers are created.
                tableMetadata.Stats.Slice = slices > 1 ? slice + 1 : slice;
                deletedWriters[slice] = DiffFileWriter.CreateForWrite(tableName, tableMetadata, DiffMode.Deleted, false, null);
                addedWriters[slice] = DiffFileWriter.CreateForWrite(tableName, tableMetadata, DiffMode.Added, false, null);
                changedWriters[slice] = DiffFileWriter.CreateForWrite(tableName, tableMetadata, DiffMode.Changed, false, null);
            }
            var detectUpdates = tableMetadata.ComparisonOptions.DetectUpdates;
            // Per-column change flags are computed only when updates are detected and at least one
            // changed-file header keeps changed columns. Otherwise a single equality test per row
            // is enough.
            Boolean trackChangedColumns = detectUpdates && changedWriters.Any(d => !d.GetFileHeader().HasWholeRows());
            // Only the deleted and added counters are reset here; the other counters keep whatever
            // values they already hold.
            stats.DeletedRecords = 0;
            stats.AddedRecords = 0;
            // A null reader counts as empty, so every row of the other side goes to the added or
            // deleted files.
            hasA = readerA?.Read() ?? false;
            hasB = readerB?.Read() ?? false;
            while (hasA && hasB && !cancellationToken.IsCancellationRequested) {
                try {
                    valuesA = readerA.GetBuffer().CurrentValues;
                    valuesB = readerB.GetBuffer().OtherValues;
                    // A positive result means the target row sorts after the source row. The
                    // source key therefore has no match on the target side and is a deletion.
                    comparison = rowComparer.Compare(valuesB, valuesA);
                    if (comparison > 0) {
                        // The writer index is taken before the counter grows. With 3 slices,
                        // deleted rows 1 to 4 go to writers 0, 1, 2 and 0.
                        deletedWriters[stats.DeletedRecords % slices].WriteRow(readerA.GetBuffer());
                        stats.DeletedRecords++;
                        stats.RecordsProcessed++;
                        hasA = readerA.Read();
                        continue;
                    }
                    if (comparison < 0) {
                        // Target-only rows are additions and follow the same round-robin as
                        // deletions, using their own counter.
                        addedWriters[stats.AddedRecords % slices].WriteRow(readerB.GetBuffer());
                        stats.AddedRecords++;
                        stats.RecordsProcessed++;
                        hasB = readerB.Read();
                        continue;
                    }
                    Boolean changed;
                    // Equal keys with update detection off are always counted as equal, whatever
                    // their other values.
                    if (!detectUpdates) {
                        changed = false;
                    } else if (trackChangedColumns) {
                        // Returns one flag per column, and the out value says whether any flag is
                        // set.
                        Span<Boolean> changedColumns = keyComparer.CompareRowsAndReport(valuesB, valuesA, out Boolean differs);
                        changed = differs;
                        if (changed) {
                            // rowBuffer is shared and is refilled only for a changed pair, just
                            // before it is written. Each write therefore carries the pair just
                            // compared.
                            rowBuffer.LoadValues(valuesB, valuesA);
                            rowBuffer.SetColumnMask(changedColumns);
                        }
                    } else {
                        changed = !keyComparer.Equals(valuesB, valuesA);
                        if (changed) {
                            rowBuffer.LoadValues(valuesB, valuesA);
                        }
                    }
                    if (changed) {
                        // Here the counter grows before the index is taken. With 3 slices, changed
                        // rows 1, 2 and 3 go to writers 1, 2 and 0.
                        changedCount = ++stats.ChangedRecords;
                        changedWriters[changedCount % slices].WriteRow(rowBuffer);
                    } else {
                        stats.EqualRecords++;
                    }
                    stats.RecordsProcessed++;
                    hasA = readerA.Read();
                    hasB = readerB.Read();
                    continue;
                } catch (Exception ex) {
                    // A failing row is counted and reported, and then both readers move on. The
                    // current rows on both sides are skipped, whichever one caused the failure.
                    stats.FailedRecords++;
                    GetMessages().Add(ex.ToReport(false));
                    hasA = readerA?.Read() ?? false;
                    hasB = readerB?.Read() ?? false;
                }
            }
            // The loop stops when a side runs out, but the other side's current row is already
            // loaded. That row is written first, then its reader is drained into the same kind of
            // file.
            if (hasA && !cancellationToken.IsCancellationRequested) {
                deletedWriters[stats.DeletedRecords % slices].WriteRow(readerA.GetBuffer());
                stats.DeletedRecords++;
                stats.RecordsProcessed++;
                while (readerA.Read()) {
                    deletedWriters[stats.DeletedRecords % slices].WriteRow(readerA.GetBuffer());
                    stats.DeletedRecords++;
                    stats.RecordsProcessed++;
                }
            }
            if (hasB && !cancellationToken.IsCancellationRequested) {
                addedWriters[stats.AddedRecords % slices].WriteRow(readerB.GetBuffer());
                stats.AddedRecords++;
                stats.RecordsProcessed++;
                while (readerB.Read()) {
                    addedWriters[stats.AddedRecords % slices].WriteRow(readerB.GetBuffer());
                    stats.AddedRecords++;
                    stats.RecordsProcessed++;
                }
            }
            // The readers are closed and the metadata is saved as JSON beside the diff files. An
            // exception earlier in the try skips both steps.
            readerA?.CloseSource(true);
            readerB?.CloseSource(true);
            FileHelper.Save(DiffFileWriter.GetBasePath(tableName, tableMetadata.TableName, null) + ResourceStrings.GetString(-1948802164), tableMetadata.ToJson());
        } catch (Exception ex) {
            // Outer failures, such as writer creation or reader closing, are reported rather than
            // thrown.
            GetMessages().Add(ex.ToReport(false));
        } finally {
            // All writers are disposed whether or not the comparison finished.
            deletedWriters.ForEach(d => d?.Dispose());
            addedWriters.ForEach(d => d?.Dispose());
            changedWriters.ForEach(d => d?.Dispose());
        }
    }
}

/// <summary>
/// A settings page whose base builds the usual replication options, after which this page hides the
/// ones listed below.
/// </summary>
public sealed class HiddenOptionsPage : ReplicationSettings {
    public HiddenOptionsPage(ReplicationProjectType program) : base(program) {
    }
    protected override void UpdateVisibility() {
        // The base runs first, so these assignments come last and stay in effect after it sets
        // visibility.
        base.UpdateVisibility();
        Options.GetSync().Visible = false;
        Options.GetComparisonOptions().Visible = false;
        Options.GetFullTableSync().Visible = false;
        Options.GetDisableMissingIndexes().Visible = false;
        Options.GetBatchSize().Visible = false;
        Options.GetCommandTimeout().Visible = false;
        Options.GetStopOnError().Visible = false;
        Options.GetRetryCount().Visible = false;
        Options.GetSourceConnectionRetries().Visible = false;
        Options.GetOrderedDestinationIndexSets().Visible = false;
        Options.GetIndexFileImportIterations().Visible = false;
        Options.GetCreateDatabase().Visible = false;
        Options.GetTableCreation().Visible = false;
        Options.GetIndexes().Visible = false;
        Options.GetDeleteMissingIndexes().Visible = false;
        Options.GetForeignKeys().Visible = false;
        Options.GetDeleteMissingForeignKeys().Visible = false;
        Options.GetCopyDefaults().Visible = false;
        Options.GetDeleteDefaultConstraints().Visible = false;
        Options.GetFileFolderFilter().Visible = false;
        Options.GetFileDatabaseFilter().Visible = false;
    }
}

/// <summary>
/// Pairs a qualified table name with an alias; both can be changed after construction.
/// </summary>
public sealed record TableReference2 {
    private QualifiedName table;
    private String alias;
    public TableReference2(QualifiedName table, String alias) {
        this.table = table;
        this.alias = alias;
    }
    public QualifiedName GetTable() {
        return table;
    }
    public void SetTable(QualifiedName value) {
        table = value;
    }
    public String GetAlias() {
        return alias;
    }
    public void SetAlias(String value) {
        alias = value;
    }
    /// <summary>
    /// Used by the record's generated ToString to print the table and the alias.
    /// </summary>
    private Boolean PrintMembers(StringBuilder builder) {
        builder.Append(ResourceStrings.GetString(-1948799114));
        builder.Append((Object)GetTable());
        builder.Append(ResourceStrings.GetString(-1948799135));
        builder.Append(GetAlias());
        return true;
    }
    /// <summary>
    /// Lets callers write var (table, alias) = reference to get both values.
    /// </summary>
    public void Deconstruct(out QualifiedName table, out String alias) {
        table = GetTable();
        alias = GetAlias();
    }
}

/// <summary>
/// Describes one index by name, type and subtype, with source and target column lists. Type,
/// SubType and Name can only be set at construction or in an initializer.
/// </summary>
public sealed class IndexDefinition {
    private readonly IndexType fkd;
    private readonly IndexSubType fke;
    private readonly String fkf;
    private String fkg;
    private Boolean fkh;
    private IndexColumnSpec[] fki;
    private IndexColumnSpec[] fkj;
    /// <summary>
    /// Both column lists start as empty arrays, so they are not null unless a setter later assigns
    /// null.
    /// </summary>
    public IndexDefinition(String name, IndexType type, IndexSubType subType) {
        fkd = type;
        fke = subType;
        fkf = name;
        fki = Array.Empty<IndexColumnSpec>();
        fkj = Array.Empty<IndexColumnSpec>();
    }
    public IndexType Type {
        get {
            return fkd;
        }
        // init accessors may assign readonly fields, which lets object initializers override the
        // constructor's values.
        init {
            fkd = value;
        }
    }
    public IndexSubType SubType {
        get {
            return fke;
        }
        init {
            fke = value;
        }
    }
    public String Name {
        get {
            return fkf;
        }
        init {
            fkf = value;
        }
    }
    /// <summary>
    /// TargetName and Ordered stay mutable after construction.
    /// </summary>
    public String TargetName {
        get {
            return fkg;
        }
        set {
            fkg = value;
        }
    }
    public Boolean Ordered {
        get {
            return fkh;
        }
        set {
            fkh = value;
        }
    }
    /// <summary>
    /// Its getter always returns null, and with WhenWritingNull the property is never serialized.
    /// It only accepts the older JSON shape on read.
    /// </summary>
    [Obsolete("Do not use, for JSON compatibility reasons only.")]
    [JsonPropertyName("Columns")]
    [JsonIgnore(Condition = JsonIgnoreCondition.WhenWritingNull)]
    public String[] Columns {
        get {
            return null;
        }
        set {
            // Each name becomes a spec with the default sort direction. For example, ["Id","Name"]
            // gives two specs, and a null array gives an empty list.
            CustomizedColumns = value?.Select(c => new IndexColumnSpec(c))?.ToArray() ?? Array.Empty<IndexColumnSpec>();
        }
    }
    [Obsolete("Do not use, for JSON compatibility reasons only.")]
    [JsonPropertyName("TargetColumns")]
    [JsonIgnore(Condition = JsonIgnoreCondition.WhenWritingNull)]
    public String[] TargetColumns {
        get {
            return null;
        }
        set {
            // Fills the target column list from plain names, in the same way as Columns does for
            // the source list.
            CustomizedTargetColumns = value?.Select(c => new IndexColumnSpec(c))?.ToArray() ?? Array.Empty<IndexColumnSpec>();
        }
    }
    [JsonPropertyName("CustomizedColumns")]
    public IndexColumnSpec[] CustomizedColumns {
        get {
            return fki;
        }
        set {
            fki = value;
        }
    }
    [JsonPropertyName("CustomizedTargetColumns")]
    public IndexColumnSpec[] CustomizedTargetColumns {
        get {
            return fkj;
        }
        set {
            fkj = value;
        }
    }
    /// <summary>
    /// Only the target-side columns are converted, each through the implicit operator below. The
    /// source-side list plays no part here.
    /// </summary>
    public IndexColumn[] ToIndexColumns() {
        return CustomizedTargetColumns.Select(c => (IndexColumn)c).ToArray();
    }

    public sealed class IndexColumnSpec {
        private String fkt;
        private Meta.Model.Index.IndexDirection fku;
        /// <summary>
        /// The parameterless constructor lets System.Text.Json create instances and then fill Name
        /// and SortDirection through their setters.
        /// </summary>
        public IndexColumnSpec() {
        }
        /// <summary>
        /// When no sort direction is passed, the enum's default value is used.
        /// </summary>
        public IndexColumnSpec(String name, Meta.Model.Index.IndexDirection sortDirection = default) {
            Name = name;
            SortDirection = sortDirection;
        }
        public String Name {
            get {
                return fkt;
            }
            set {
                fkt = value;
            }
        }
        public Meta.Model.Index.IndexDirection SortDirection {
            get {
                return fku;
            }
            set {
                fku = value;
            }
        }
        /// <summary>
        /// Copies the name and direction into a new IndexColumn, so later changes to the spec do
        /// not reach the converted column.
        /// </summary>
        public static implicit operator IndexColumn(IndexColumnSpec data) {
            return new IndexColumn(data.Name, data.SortDirection);
        }
    }
}
