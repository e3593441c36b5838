/*
 * Makes an ODBC table build ODBC column items, each created with the engine of the database that
 * owns the table.
 */
using MetaAdapter.Dbs.Odbc;
using Meta.Model;
using Meta;
using System.Data.Odbc;
using System.Data.Common;

internal sealed class OdbcBoundTable(QualifiedName name, OdbcDatabase db) : OdbcTable(name, db)
{
    public override TableColumn AddColumn(string name) => AddColumn(new OdbcColumnItem(name, ParentDatabase.Engine));    
}
