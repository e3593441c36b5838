/*
 * Models a table whose AddColumn creates a GuptaSqlBaseColumn using the parent database's engine
 * and registers it.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.GuptaSqlBase;

internal sealed class GuptaSqlBaseTable(
    QualifiedName name,
    GuptaSqlBaseDatabase db)
    : Meta.Model.Table(name, db)
{
    public override TableColumn AddColumn(string columnName)
        => AddColumn(new GuptaSqlBaseColumn(columnName, this.ParentDatabase.Engine));
}
