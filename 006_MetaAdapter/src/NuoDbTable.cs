/*
 * Table subtype for NuoDb; AddColumn(string) builds a NuoDbColumn bound to the parent database's
 * engine and registers it.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.NuoDb;

internal sealed class NuoDbTable : Table
{
    public NuoDbTable(QualifiedName name, global::Meta.Database database)
        : base(name, database)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // The base overload taking a TableColumn adds it and supplies the returned column.
        return AddColumn((TableColumn)new NuoDbColumn(name, base.ParentDatabase.Engine));
    }
}
