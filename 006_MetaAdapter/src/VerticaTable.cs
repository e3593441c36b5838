/*
 * Table subtype for Vertica; AddColumn(string) creates a VerticaColumn with the parent database's
 * engine and adds it.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Vertica;

internal sealed class VerticaTable : Table
{
    public VerticaTable(QualifiedName name, VerticaDatabase database)
        : base(name, database)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // The base AddColumn(TableColumn) overload performs the addition and returns the column.
        return AddColumn((TableColumn)new VerticaColumn(name, base.ParentDatabase.Engine));
    }
}
