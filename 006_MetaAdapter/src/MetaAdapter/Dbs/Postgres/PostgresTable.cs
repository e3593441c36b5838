/*
 * Postgres table model whose added columns are always PostgresColumn objects, so they can later be
 * found by ordinal position.
 */
using System.Data;
using System.Linq;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Npgsql;
using Util.Extensions;

namespace MetaAdapter.Dbs.Postgres
{
    public class PostgresTable : Table
    {
        public PostgresTable(QualifiedName name, PostgresDatabase db) : base(name, db)
        {

        }
        public override TableColumn AddColumn(string colName)
        {            
            // Builds the column with the owning database's engine, then hands it to the base
            // AddColumn.
            return AddColumn(new PostgresColumn(colName, ParentDatabase.Engine));
        }
        public PostgresColumn GetColumnByOrdinal(int ordinal)
        {
            // Returns null when no column has that ordinal.
            return Columns.Cast<PostgresColumn>().FirstOrDefault(a => a.Ordinal == ordinal);
        }
    }
}
