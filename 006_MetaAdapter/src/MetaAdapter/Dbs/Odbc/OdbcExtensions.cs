/*
 * Reads the rows that GetSchema returns for the Tables, Columns and Indexes collections by column
 * position, following the ODBC catalog result layout, and converts the values to strings, numbers
 * and flags. OdbcDatabase relies on these positions instead of column names, so a driver that
 * orders its result columns differently yields mismatched values.
 */
using System.Data;

namespace MetaAdapter.Dbs.Odbc {
    public static class OdbcExtensions {
        public static string TableViewSchema(this DataRow row) => row[1].ToStr();

        public static string TableViewName(this DataRow row) => row[2].ToStr();

        public static string TableViewType(this DataRow row) => row[3].ToStr();

        public static bool TableViewHasSchema(this DataRow row) => !string.IsNullOrWhiteSpace(TableViewSchema(row));

        public static bool TableViewIsTable(this DataRow row) => TableViewType(row) == "TABLE";

        public static bool TableViewIsView(this DataRow row) => TableViewType(row) == "VIEW";

        public static string ColumnName(this DataRow row) => row[3].ToStr();

        public static string ColumnTypeName(this DataRow row) => row[5].ToStr();

        public static short ColumnDataType(this DataRow row) => Convert.ToInt16(row[4]);

        public static bool ColumnNullable(this DataRow row) => Convert.ToBoolean(row[10]);

        public static bool ColumnNotNullable(this DataRow row) => !ColumnNullable(row);

        public static int ColumnSize(this DataRow row) => row[6].IntOrDefault(0);

        public static int ColumnPrecision(this DataRow row) => row[8].IntOrDefault(0);

        public static int ColumnScale(this DataRow row) => row[8].IntOrDefault(0);

        public static string IndexName(this DataRow row) => row[5].ToStr();

        public static string IndexTableName(this DataRow row) => row[2].ToStr();

        /// <summary>
        /// In the ODBC statistics layout, position 3 of an index row holds the non-unique flag,
        /// hence the negation.
        /// </summary>
        public static bool IndexIsUnique(this DataRow row) => !Convert.ToBoolean(row[3]);

        public static string IndexColumnName(this DataRow row) => Util.Helper.AsString(row[8]);

        public static int IndexColumnOrdinal(this DataRow row) => Convert.ToInt32(row[7]);

        public static int IndexType(this DataRow row) => Convert.ToInt32(row[6]);

        /// <summary>
        /// True when the bit with value 2 is clear in the type value at position 6.
        /// </summary>
        public static bool IndexIsClustered(this DataRow row) => (IndexType(row) & 2) == 0;

        public static string IndexAscOrDesc(this DataRow row) => row[9].ToStr();

        /// <summary>
        /// Any value other than exactly "A" counts as descending.
        /// </summary>
        public static bool IndexIsDescending(this DataRow row) => IndexAscOrDesc(row) != "A";

        /// <summary>
        /// Turns DBNull into the given default; any other value goes through Convert.ToInt32, which
        /// throws if the value is not numeric.
        /// </summary>
        private static int IntOrDefault(this object a, int def) => a == DBNull.Value ? def : Convert.ToInt32(a);

        private static string ToStr(this object a) => Util.Helper.AsString(a);
    }
}
