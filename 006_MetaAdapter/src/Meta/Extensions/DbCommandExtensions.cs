/*
 * DbCommand.ExecuteNonQuerySafeAsync (and below, IDataRecord.TryGetOrdinal and the console colour codes), which Database.ExecuteSqlSafeAsync awaits: it
 * runs the command and reports success; a failure is left to the caller's handler, which repairs the
 * connection and turns it into a failed ResultTuple.
 */
using System.Data;
using System.Data.Common;
using Util;

namespace Meta;

public static class DbCommandExtensions
{
    public static async Task<ResultTuple> ExecuteNonQuerySafeAsync(this DbCommand command)
    {
        await command.ExecuteNonQueryAsync();
        return ResultTuple.Success;
    }
}

public static class DataRecordExtensions
{
    /// <summary>The ordinal of a column, or -1 where the reader has none of that name.</summary>
    public static int TryGetOrdinal(this IDataRecord record, string name)
    {
        for (var i = 0; i < record.FieldCount; i++)
            if (string.Equals(record.GetName(i), name, StringComparison.OrdinalIgnoreCase)) return i;
        return -1;
    }
}

/// <summary>Console colour codes that SQL error reports are marked with.</summary>
internal static class color
{
    public const string Red = "\u001b[31m";
    public const string RegularNoColor = "\u001b[0m";
}
