/*
 * Enums and codes the parts share that no file declared: the product of the family a program is
 * (AppName), the badge an option shows (BadgeType), byte units (ByteUnit) and the fallback error
 * texts (ErrorCode).
 */
namespace Util;

/// <summary>Which program of the family runs (Helper.AppName).</summary>
public enum AppName
{
    FullConvert,
    Lite,
    Portable,
    Cli,
    Batch,
    Service,
    Tasks,
    DataReplicator,
    Replicator,
    ReplicationEngine,
    DestinationDataCopy,
    LoaderUtility,
    OmniLoader,
    RunView,
    Spectral,
    TableStats,
    Transport,
}

/// <summary>Badge shown beside an option.</summary>
public enum BadgeType
{
    None,
    Free,
    New,
    Premium,
}

/// <summary>Units of byte sizes (UtilEnums.ToBytes).</summary>
public enum ByteUnit
{
    Byte,
    Kilobyte,
    Megabyte,
    Gigabyte,
    Terabyte,
}

/// <summary>Fallback texts where a value or message is missing.</summary>
public static class ErrorCode
{
    public const string Unknown = "Unknown";
    public const string Console = "Console";
}
