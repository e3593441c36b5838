/*
 * Makes a Teradata table create Teradata columns carrying the owning database's engine.
 */
using MetaAdapter.Dbs.Teradata;
using Meta;
using System.Data.Odbc;
using Meta.Model;

internal sealed class TeradataTable(QualifiedName name, TeradataDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string name) => AddColumn(new TeradataColumn(name, ParentDatabase.Engine));
}
