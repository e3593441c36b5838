/*
 * Makes a DBF table create DBF columns carrying the owning database's engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Dbf;

internal sealed class DbfTable(QualifiedName name, DbfDatabase db) : Table(name, db)
{

    public override TableColumn AddColumn(string name) => AddColumn(new DbfColumn(name, ParentDatabase.Engine));
}
