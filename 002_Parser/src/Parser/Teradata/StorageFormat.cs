/*
 * Storage format name; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Storage format.</summary>
    internal enum StorageFormat
    {
        Invalid,
        Avro,
        Bson,
        Json,
        Ubjson
    }
}
