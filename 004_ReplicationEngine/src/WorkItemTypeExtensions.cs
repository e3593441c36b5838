/*
 * Classifies work item types: LoadTableData counts as data work but not as a data transfer, which
 * covers only export and streaming into remote storage.
 */
#nullable enable
using ReplicationEngine.WorkItems;

public static class WorkItemTypeExtensions
{
  public static bool IsDataTransferItem(this WorkItemType itemType) => itemType is WorkItemType.ExportData or WorkItemType.StreamDataIntoRemoteStorage;

  public static bool IsDataWorkItem(this WorkItemType itemType)
  => itemType switch
  {
    WorkItemType.ExportData => true,
    WorkItemType.LoadTableData => true,
    WorkItemType.StreamDataIntoRemoteStorage => true,
    _ => false
  };

}
