/*
 * Table subtype for VistaDB; a column added by name is a VistaDbColumn built on the parent
 * database's engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.VistaDb;

internal sealed class VistaDbTable : Table
{
    public VistaDbTable(QualifiedName name, VistaDbDatabase database)
        : base(name, database)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // Registration happens in the base AddColumn(TableColumn) overload, whose returned column
        // is passed back.
        return AddColumn((TableColumn)new VistaDbColumn(name, base.ParentDatabase.Engine));
    }
}
