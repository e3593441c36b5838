/*
 * A table for the SQLite model that creates its columns as SqliteColumn instances, using the
 * engine of its parent database.
 */
using Meta;
using Meta.Model;

namespace MetaAdapter.Dbs.Sqlite
{
    /// <summary>
    /// Sqlite Table
    /// </summary>
    public class SqliteTable : Table
    {
        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        /// <param name="name">The table name</param>
        /// <param name="db">The table database</param>
        public SqliteTable(QualifiedName name, SqliteDatabase db) : base(name, db)
        {
        }

        /// <summary>
        /// Adds a column to this table, with data type determined
        /// by by the <see cref="Dialect"/> of the <see cref="Database"/>
        /// </summary>
        /// <param name="colName">The column name to add</param>
        /// <returns>The parsed <see cref="ColumnType"/>.</returns>
        public override TableColumn AddColumn(string colName)
        {
            // The new column is built with ParentDatabase.Engine and passed to the base AddColumn
            // overload.
            var c = new SqliteColumn(colName, ParentDatabase.Engine);
            return AddColumn(c);
        }
    }
}
