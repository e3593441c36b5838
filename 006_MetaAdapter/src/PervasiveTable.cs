/*
 * Table subtype for Pervasive databases; adding a column by name creates a PervasiveColumn using
 * the parent database's engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Pervasive;

internal sealed class PervasiveTable : Table
{
    public PervasiveTable(QualifiedName name, PervasiveDatabase database)
        : base(name, database)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // Delegates registration to the base AddColumn(TableColumn) overload and returns what it
        // gives back.
        return AddColumn((TableColumn)new PervasiveColumn(name, base.ParentDatabase.Engine));
    }
}
