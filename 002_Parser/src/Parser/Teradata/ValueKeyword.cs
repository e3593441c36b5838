/*
 * Keyword values accepted as option settings; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Value keyword for SET SESSION, etc.</summary>
    internal enum ValueKeyword
    {
        Invalid,
        All,
        Autotemp,
        /// <summary>
        /// Avro is 3 here but 1 in StorageFormat, so converting between the two enums needs a
        /// mapping by name; a numeric cast gives the wrong member.
        /// </summary>
        Avro,
        Bson,
        Bytes,
        Default,
        Definer,
        Insert,
        Invoker,
        Json,
        Kbytes,
        Kilobytes,
        Manual,
        Maximum,
        Minimum,
        Never,
        None,
        Not,
        Off,
        On,
        Ubjson
    }
}
