/*
 * Lets an adapter import tables from storage, taking its import settings from an export's
 * connection info.
 */
using Meta.ConnInfos;
using Meta.Model;

using Util.Extensions;

namespace Meta.Interfaces;

public partial interface IImportDatabase
{
  bool ImportOnly { get; set; }
  string GetImportCode(QualifiedName tableName, TableColumn[] columns, DateTime timestamp);
  public bool UseSourceAuthentication => false;

  public void CopyFromExportInfo(StorageConnInfo exportInfo)
  {
    // The current AzureConnInfo is saved before ImportInfo is replaced, and it is put back unless
    // UseSourceAuthentication is true, which by default it is not.
    AzureConnInfo azureInfo = ImportInfo.AzureConnInfo.Clone();
    ImportOnly = true;
    ImportInfo = exportInfo.Clone();

    if (!UseSourceAuthentication) ImportInfo.AzureConnInfo = azureInfo;
  }
}
