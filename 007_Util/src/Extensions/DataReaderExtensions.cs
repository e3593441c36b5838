/*
 * Asks a data reader whether its result holds a column, by name and ignoring case, without the
 * IndexOutOfRangeException that GetOrdinal throws for a missing one.
 */
using System.Data;

namespace Util.Extensions;

public static class DataReaderExtensions
{
    /// <summary>
    /// True when the current result has a column of that name (case ignored).
    /// </summary>
    public static bool ColumnExists(this IDataRecord reader, string columnName)
    {
        for (var i = 0; i < reader.FieldCount; i++)
        {
            if (string.Equals(reader.GetName(i), columnName, StringComparison.OrdinalIgnoreCase))
                return true;
        }
        return false;
    }
}
