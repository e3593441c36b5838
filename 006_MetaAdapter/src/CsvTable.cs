/*
 * Makes a CSV table create CSV columns carrying the owning database's engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Csv;

internal sealed class CsvTable(QualifiedName name, CsvDatabase db) : Table(name, db)
{

    public override TableColumn AddColumn(string name) => AddColumn(new CsvColumn(name, ParentDatabase.Engine));
}
