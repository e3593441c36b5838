/*
 * The settings that the engine's stages read from the project options and that no
 * option of ReplicationOptions holds. Each answers with the value of an option left at its default
 * (a switch that is off, no size cap), or with the option that carries the same meaning.
 */
using Util;

public partial class ReplicationSettings
{
	/// <summary>
	/// Loading self-referencing tables with their keys nulled first and filled in afterwards; off.
	/// </summary>
	public bool DeferSelfReferences() => false;

	/// <summary>
	/// Reading only the flagged (target-side) metadata requests, or skipping them; both off.
	/// </summary>
	public bool GetFlaggedOnly() => false;

	public bool GetSkipFlagged() => false;

	/// <summary>
	/// The target's metadata is read before the load; not skipped.
	/// </summary>
	public bool SkipsTargetMetadata() => false;

	/// <summary>
	/// Rows that equal the target's are written all the same.
	/// </summary>
	public bool SkipIdenticalRows() => false;

	/// <summary>
	/// A run changes the target; it is no simulation.
	/// </summary>
	public bool IsSimulation() => false;

	/// <summary>
	/// New schemas are read back from the target rather than added to the model by name.
	/// </summary>
	public bool LoadsMetadataFromSchema() => false;

	/// <summary>
	/// The table list follows the metadata that was read.
	/// </summary>
	public bool SkipsTableLoad() => false;

	/// <summary>
	/// The size in megabytes a slice of a sliced read may hold; 0 sets no cap.
	/// </summary>
	public int GetSlicePartitionMegabytes() => 0;

	/// <summary>
	/// The workers that feed one load in parallel: the project's parallelism.
	/// </summary>
	public int GetDataFlowParallelism() => GetParallelism();

	/// <summary>
	/// The report of a run is kept.
	/// </summary>
	public bool IsEnabled() => true;

	/// <summary>
	/// The label a run report shows for the project: the name of its kind.
	/// </summary>
	public string GetProjectLabel(ReplicationProjectType projectType) => projectType.ToString();

	/// <summary>
	/// The file a DDL fetch writes; none is configured, so the report picks its default.
	/// </summary>
	public string GetOutputFile() => null;
}
