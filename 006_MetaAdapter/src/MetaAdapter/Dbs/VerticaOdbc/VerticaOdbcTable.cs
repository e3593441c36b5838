/*
 * Makes every column added to this table a VerticaOdbcColumn bound to the parent database's
 * engine.
 */
using Meta;
using MetaAdapter.Dbs.Odbc;
using Meta.Model;

namespace MetaAdapter.Dbs.VerticaOdbc;

public class VerticaOdbcTable : Table
{
    public VerticaOdbcTable(QualifiedName name, Database db)
        : base(name, db) { }

    public override Meta.Model.TableColumn AddColumn(string colName) =>
        AddColumn(new VerticaOdbcColumn(colName, ParentDatabase.Engine));
}
