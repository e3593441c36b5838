/*
 * Copies settings from one import-capable connection to another, treating favorites by connection
 * side. On the source side the import options are reset to defaults; on the other side the target
 * keeps its own import choices.
 */
using Meta.FileStorage;
using Util.Extensions;

namespace Meta.ConnInfos;

public partial interface IImportStorage
{
    public bool UseSourceAuthentication { get; set; }

    public bool ImportOnly { get; set; }

    public static StorageConnInfo ImportStorageInfoDefault() => new ();
    
    void CopyTo(IImportStorage item, ConnectionSide side, bool isFavorite)
    {
        if (isFavorite)
        {
            if (side is ConnectionSide.Source)
            {
                this.CopyTo(item);
                item.ImportOnly = false;
                item.UseSourceAuthentication = true;
                item.ImportStorageInfo = IImportStorage.ImportStorageInfoDefault();
                return;
            }

            // Saved before the general copy overwrites them, then restored; the saved import
            // storage returns only when the target is import-only with source authentication,
            // otherwise it keeps what the copy brought.
            var importOnly = item.ImportOnly;
            var sourceAuthentication = item.UseSourceAuthentication;
            var importStorage = item.ImportStorageInfo.Clone();
            this.CopyTo(item);
            item.ImportOnly = importOnly;
            item.UseSourceAuthentication = sourceAuthentication;
            if (item is { ImportOnly: true, UseSourceAuthentication: true })
            {
                item.ImportStorageInfo = importStorage;
            }
        }
        else
        {
            this.CopyTo(item);
        }
    }
}
