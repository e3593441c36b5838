/*
 * One unit of work that the planner queues and a worker (DataContext) carries out: its type, the
 * execution options it runs with (Context), the source and target ids it reports under (the job
 * group and the table's run id), the attempt number the replicator gives it, and the one payload
 * that its type needs. Clone copies every field, so a chunk sent to several workers carries the
 * same payload under a new attempt number.
 */
#nullable disable

using System.Text.Json.Serialization;

using Meta;
using ReplicationEngine.WorkItems;

public sealed class WorkItem2
{
    // Kept by the JSON copy that JobTracker makes of a slice for its group item.
    [JsonInclude]
    private int? sourceId;
    [JsonInclude]
    private int? targetId;
    [JsonInclude]
    private int attempt;
    private int generation;
    private int partition;
    private bool hasData;
    private string path;
    private ImportSettingsRecord import;
    private MetadataRequest metadata;
    private ComparisonInfo comparison;
    private ScriptPayload transfer;
    private ExportInfo export;
    private SchemaDefinition schema;
    private TableDefinition table;
    private IndexDefinition2 index;
    private ForeignKeyDefinition foreignKey;
    private ObjectIdentity sequence;
    private NameMapping truncation;
    private DeltaCopyInfo deltaCopy;
    private TableLoadOptions synchronization;
    private TableReference identityReset;
    private ConnectRequest schedule;
    private CountRequest recordCount;
    private LoadTableDataItem tableLoad;

    public WorkItemType Type { get; set; }

    /// <summary>The execution options the planner hands to every item.</summary>
    public ExecutionOptions Context { get; set; }

    public DdlTargetKey DdlFetch { get; set; }

    public LoaderOptions Validation { get; set; }

    public BoundarySpec Policy { get; set; }

    public CleanupInfo Cleanup { get; set; }

    /// <summary>The job group (the sliced table's run) the item reports under; null outside a group.</summary>
    public void SetSourceId(int? value) => sourceId = value;

    public int? GetSourceId() => sourceId;

    /// <summary>The index of the table the item works on; null for items of no table.</summary>
    public void SetTargetId(int? value) => targetId = value;

    public int? GetTargetId() => targetId;

    public void SetAttempt(int value) => attempt = value;

    public int GetAttempt() => attempt;

    public void SetGeneration(int value) => generation = value;

    public void SetImport(ImportSettingsRecord value) => import = value;

    public ImportSettingsRecord GetImport() => import;

    public void SetMetadata(MetadataRequest value) => metadata = value;

    public MetadataRequest GetMetadata() => metadata;

    public void SetComparison(ComparisonInfo value) => comparison = value;

    public ComparisonInfo GetComparison() => comparison;

    public void SetTransfer(ScriptPayload value) => transfer = value;

    public ScriptPayload GetTransfer() => transfer;

    public void SetExport(ExportInfo value) => export = value;

    public ExportInfo GetExport() => export;

    public void SetSchema(SchemaDefinition value) => schema = value;

    public SchemaDefinition GetSchema() => schema;

    public void SetTable(TableDefinition value) => table = value;

    public TableDefinition GetTable() => table;

    public void SetIndex(IndexDefinition2 value) => index = value;

    /// <summary>The foreign key a CreateForeignKey item creates.</summary>
    public void SetForeignKey(ForeignKeyDefinition value) => foreignKey = value;

    public ForeignKeyDefinition GetForeignKey() => foreignKey;

    public IndexDefinition2 GetIndex() => index;

    public void SetSequence(ObjectIdentity value) => sequence = value;

    public ObjectIdentity GetSequence() => sequence;

    public void SetTruncation(NameMapping value) => truncation = value;

    public NameMapping GetTruncation() => truncation;

    public void SetDeltaCopy(DeltaCopyInfo value) => deltaCopy = value;

    public DeltaCopyInfo GetDeltaCopy() => deltaCopy;

    public void SetSynchronization(TableLoadOptions value) => synchronization = value;

    public TableLoadOptions GetSynchronization() => synchronization;

    public void SetIdentityReset(TableReference value) => identityReset = value;

    public TableReference GetIdentityReset() => identityReset;

    public void SetSchedule(ConnectRequest value) => schedule = value;

    public ConnectRequest GetSchedule() => schedule;

    public void SetRecordCount(CountRequest value) => recordCount = value;

    public CountRequest GetRecordCount() => recordCount;

    public void SetTableLoad(LoadTableDataItem value) => tableLoad = value;

    public LoadTableDataItem GetTableLoad() => tableLoad;

    /// <summary>The name of the table the payload is about, or null when the payload names none.</summary>
    public QualifiedName GetQualifiedName() =>
        synchronization?.SourceName ?? tableLoad?.TableName ?? metadata?.TableName ?? Validation?.TableName;

    /// <summary>For the progress screen's row of the item: the table it works on, else its type.</summary>
    public string GetTitle() => GetQualifiedName()?.ToString() ?? Type.ToString();

    /// <summary>The partition an export item read; its import runs for the same partition.</summary>
    public void SetPartition(int value) => partition = value;

    public int GetPartition() => partition;

    /// <summary>Whether the export wrote any rows, and the files it wrote them to.</summary>
    public void SetHasData(bool value) => hasData = value;

    public bool HasData() => hasData;

    public void SetPath(string value) => path = value;

    public string GetPath() => path;

    public WorkItem2 Clone() => (WorkItem2)MemberwiseClone();
}
