/*
 * Models a table whose added columns are ExcelColumn instances built with the parent database's
 * engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Excel;

internal sealed class ExcelTable(
    QualifiedName name,
    ExcelDatabase db)
    : Meta.Model.Table(name, db)
{
    public override TableColumn AddColumn(string columnName)
        => AddColumn(new ExcelColumn(columnName, this.ParentDatabase.Engine));
}
