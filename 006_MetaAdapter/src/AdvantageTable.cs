/*
 * Models a table that creates each new column as an AdvantageColumn bound to the parent database's
 * engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Advantage;

internal sealed class AdvantageTable(
    QualifiedName name,
    AdvantageDatabase db)
    : Meta.Model.Table(name, db)
{
    public override TableColumn AddColumn(string columnName)
        => AddColumn(new AdvantageColumn(columnName, this.ParentDatabase.Engine));
}
