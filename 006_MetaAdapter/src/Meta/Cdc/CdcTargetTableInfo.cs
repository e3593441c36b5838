/*
 * Immutable record describing a target table; its string-keyed column dictionary is compared by
 * reference in record equality.
 */
#nullable disable

namespace Meta.Cdc;

public sealed record CdcTargetTableInfo
(
    QualifiedName TableName,
    string TargetNameExp,
    bool HasKey,
    Dictionary<string, CdcTargetColumnInfo> Columns,
    string SqlBeforeLoad,
    string SqlAfterLoad
)
{
}
