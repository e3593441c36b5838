/*
 * Immutable record describing one target column's names, data type, nullability and key flags.
 */
#nullable disable

namespace Meta.Cdc;

public sealed record CdcTargetColumnInfo
(
    string Name,
    string NameExp,
    SimpleDataType DataType,
    bool NotNull,
    bool InKey,
    bool IsIncrementing)
{
}
