/*
 * Creates storage through factory delegates assigned from outside. When a delegate is unset, the
 * matching Create method returns null rather than throwing.
 */
using Meta;
using Meta.FileStorage;

namespace MetaAdapter.Base;

public static class BaseCreator
{
    public static Func<ConnInfo, string, bool, IStorage> GetStorageFunc { get; set; }
    public static Func<ConnInfo, string, IStorage> GetExternalStorageFunc { get; set; }

    public static IStorage CreateStorage(ConnInfo connInfo, string subDirectory = null, bool isForConnecting = false)
    {
        return GetStorageFunc?.Invoke(connInfo, subDirectory, isForConnecting);
    }

    public static IStorage CreateExternalStorage(ConnInfo connInfo, string subDirectory = null)
    {
        return GetExternalStorageFunc?.Invoke(connInfo, subDirectory);
    }
}
