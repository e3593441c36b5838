/*
 * Turns column data types into upper-case names, and for an archived column finds the same-named
 * column in a source schema to recover and report its original type.
 */
using System.Linq;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Dbs.Siard;

internal static class ColumnExtensions
{
    public static string GetColumnTypeName(this TableColumn column)
    {
        if (column.DataType.ColumnType == ColumnType.DECIMAL)
        {
            if (column.DataType.Scale > 0)
            {
                return $"DECIMAL({column.DataType.Precision},{column.DataType.Scale})";
            }

            return $"DECIMAL({column.DataType.Precision})";
        }

        return column.DataType.ToString().ToUpperInvariant();
    }

    public static string GetOriginalTypeName(this SiardColumn column, IDatabase database, SiardTable table)
    {
        // Match name and parent first; the name-only fallback still finds a table whose parent
        // differs.
        Table? match = database.Tables.FirstOrDefault(t => t.Name.Name == table.Name.Name && t.Name.Parent == table.Name.Parent);
        if (match == null)
        {
            match = database.Tables.FirstOrDefault(t => t.Name.Name == table.Name.Name);
        }

        TableColumn? original = match != null ? match.Columns.FirstOrDefault(c => c.Name == column.Name) : null;
        if (original != null)
        {
            // Side effect: the found type is stored on the column, so later calls reuse it.
            column.OriginalDataType = original.DataType;
        }

        return (column.OriginalDataType ?? column.DataType).ToString().ToUpperInvariant();
    }
}
