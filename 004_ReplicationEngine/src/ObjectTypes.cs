/*
 * Holds a key of qualified name, label and tags with value equality and a shallow Clone. Next to
 * it, a routine deletes a table's storage directory and logs, without failing, when deletion does
 * not happen.
 */
using System;
using System.Text;
using System.Threading.Tasks;

using Util.Extensions;

/// <summary>
/// Equality and hashing read the settable fields, so changing a key after it is used in a hash set
/// or dictionary makes it unfindable.
/// </summary>
public sealed class MetadataKey : System.IEquatable<MetadataKey>
{
    private Meta.QualifiedName dbName;
    private string label;
    private string[] tags;

    /// <summary>
    /// Shallow copy: the clone shares the same tags array instance.
    /// </summary>
    protected MetadataKey(MetadataKey original)
    {
        dbName = original.dbName;
        label = original.label;
        tags = original.tags;
    }

    public MetadataKey() { }

    protected Type GetRecordType() => typeof(MetadataKey);
    public Meta.QualifiedName GetQualifiedName() => dbName;
    public void SetQualifiedName(Meta.QualifiedName value) => dbName = value;
    public string GetLabel() => label;
    public void SetLabel(string value) => label = value;
    public string[] GetTags() => tags;
    public void SetTags(string[] value) => tags = value;

    public override string ToString()
    {
        var builder = new StringBuilder(ResourceStrings.GetString(-1948842267));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space always comes before the closing brace.
        if(PrintMembers(builder)) { builder.Append(' '); }
        builder.Append('}');
        return builder.ToString();
    }

    protected bool PrintMembers(StringBuilder stringbuilder)
    {
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        stringbuilder.Append(ResourceStrings.GetString(-1948799114));
        // The object cast selects Append(object), which appends ToString or nothing for null. For
        // the tags array, this prints the array's type name, not its elements.
        stringbuilder.Append((object)GetQualifiedName());
        stringbuilder.Append(ResourceStrings.GetString(-1948842357));
        stringbuilder.Append(GetLabel());
        stringbuilder.Append(ResourceStrings.GetString(-1948842315));
        stringbuilder.Append((object)GetTags());
        return true;
    }

    public static bool operator !=(MetadataKey a, MetadataKey b) => !(a == b);

    /// <summary>
    /// Both null gives true through ReferenceEquals, a null left side with a non-null right gives
    /// false, and otherwise Equals decides.
    /// </summary>
    public static bool operator ==(MetadataKey a, MetadataKey b) => ReferenceEquals(a, b) || (a is not null && a.Equals(b));

    /// <summary>
    /// Folds four hashes with the multiplier -1521134295, which wraps on overflow in the default
    /// unchecked context. A null label or null tags hash to 0.
    /// </summary>
    public override int GetHashCode()
    {
        return ((((System.Collections.Generic.EqualityComparer<Type>.Default.GetHashCode(GetRecordType()) * -1521134295) +
            System.Collections.Generic.EqualityComparer<Meta.QualifiedName>.Default.GetHashCode(GetQualifiedName())) * -1521134295) +
            System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(GetLabel())) * -1521134295 +
            System.Collections.Generic.EqualityComparer<string[]>.Default.GetHashCode(GetTags());
    }

    public override bool Equals(object obj) => Equals(obj as MetadataKey);

    /// <summary>
    /// Tags compare by array reference, so two keys whose arrays have equal contents but are
    /// distinct instances are unequal. A clone shares the array and equals its original.
    /// </summary>
    public bool Equals(MetadataKey other)
    {
        return ReferenceEquals(this, other)
           || (other is not null
           && GetRecordType() == other.GetRecordType()
           && System.Collections.Generic.EqualityComparer<Meta.QualifiedName>.Default.Equals(dbName, other.dbName)
           && System.Collections.Generic.EqualityComparer<string>.Default.Equals(label, other.label)
           && System.Collections.Generic.EqualityComparer<string[]>.Default.Equals(tags, other.tags));
    }

    /// <summary>
    /// The clone equals the original until a setter is called on either one.
    /// </summary>
    public MetadataKey Clone() => new(this);
}
internal static class TableCleanup
{
    /// <summary>
    /// A read-only target uses the external conn info and the external directory for the table
    /// name. Any other target uses the regular directory for its temperature and data handling. A
    /// failed deletion or any exception is logged with the temperature's description, and Success
    /// is always returned.
    /// </summary>
    public static async Task<Util.ResultTuple> CleanupTableAsync(WorkItemExecutor executor, StorageTarget target, ChangeWriter changeWriter)
    {
        try
        {
            var connInfo = target.ConnInfo;
            // The cast runs only for read-only targets and throws if the external conn info is
            // another type. That exception lands in the catch below.
            var storageConnInfo = target.IsReadOnly ? (Meta.ConnInfos.StorageConnInfo)connInfo.StorageExternalConnInfo : target.StorageConnInfo;
            var directory = target.IsReadOnly
                ? Meta.FileStorage.Storage.GetExternalTableDirectory(target.TableName)
                : Meta.FileStorage.Storage.GetTableDirectory(null, default, (Meta.QualifiedName)null, target.Temperature, storageConnInfo.DataHandling);

            var directoryDeleted = await DeleteDirectoryAsync(connInfo, directory, target.IsReadOnly);

            // Also taken when no storage could be created, because DeleteDirectoryAsync then
            // returns false.
            if(directoryDeleted is not true)
            {
                executor.LogMessage(ResourceStrings.GetString(-1948843830) + target.Temperature.Description() + ResourceStrings.GetString(-1948843794), null);
            }

        }
        catch(System.Exception e)
        { executor.LogMessage(ResourceStrings.GetString(-1948843830) + target.Temperature.Description() + ResourceStrings.GetString(-1948843794), e.ToReport(false)); }

        return Util.ResultTuple.Success;
    }

    /// <summary>
    /// Creates the storage kind that matches the external flag and disposes it after the delete. A
    /// null storage skips DirectoryDelete and counts as not deleted.
    /// </summary>
    private static async System.Threading.Tasks.ValueTask<bool> DeleteDirectoryAsync(Meta.ConnInfo connInfo, string directory, bool external)
    {
        Meta.FileStorage.IStorage storage = external
           ? MetaAdapter.Creator.NewExternalStorage(connInfo, null)
           : MetaAdapter.Creator.NewStorage(connInfo, null, false);
        bool deleted;

        using(storage)
        {
            deleted = storage is not null && await storage.DirectoryDelete(directory);
        }
        return deleted;
    }
}
