/*
 * Classes of work item. Only Invalid has an explicit value; the rest count up from it, with
 * Connect at 1, so inserting a member shifts every later number.
 */
namespace ReplicationEngine.WorkItems
{
	/// <summary>
	///     Identifies the classes of work items.
	/// </summary>
	public enum WorkItemType
	{
		Invalid = 0,
		Connect,
		Disconnect,
		RunScript,
		ExportPrepare,
		ExportData,
		FetchDdl,
		ReadMetadata,
		ApproximateTableSizes,
		CountRecords,
		CreateForeignKey,
		CreateIndex,
		CreateSequence,
		CreateSchema,
		CreateUserDataType,
		CreateTable,
		StorageCleanup,
		LoadTableData,
		ResetIdentityCounters,
		StreamDataIntoRemoteStorage,
        TruncateTable,
		DropMySqlTempIndex,
		DropTable,
		DeltaCopyPreparation,
		ImportData,
		CompareData,
		CompareSanitize,
		SynchronizeData,
		CompareByRowVersion,
		DataValidationCompare,
		DataValidationFetch,
		CleanupDataLoad
	}
}
