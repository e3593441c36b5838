/*
 * Makes a Paradox table create Paradox columns, each given the engine of the owning database.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Paradox;

internal sealed class ParadoxTable(QualifiedName name, ParadoxDatabase db) : Table(name, db)
{

    public override TableColumn AddColumn(string name) => AddColumn(new ParadoxColumn(name, ParentDatabase.Engine));
}
