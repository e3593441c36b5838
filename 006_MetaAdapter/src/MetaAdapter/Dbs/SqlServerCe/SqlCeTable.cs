/*
 * Makes every column added to this table a SqlCeColumn bound to the database's engine.
 */
using Meta.Model;

using Meta;
namespace MetaAdapter.Dbs.SqlServerCe;

public class SqlCeTable(QualifiedName name, SqlCeDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string colName) => base.AddColumn(new SqlCeColumn(colName, ParentDatabase.Engine));
}
