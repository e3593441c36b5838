/*
 * Makes every column added to an ODBC table an OdbcColumn bound to the parent database's engine.
 */
using Meta;

namespace MetaAdapter.Dbs.Odbc;

using Meta.Model;

public class OdbcTable(QualifiedName name, OdbcDatabase db) : Table(name, db) {
    public override TableColumn AddColumn(string colName) =>
        this.AddColumn(new OdbcColumn(colName, this.ParentDatabase.Engine));
}
