/*
 * A table whose added columns are Progress columns.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Progress;

internal sealed class ProgressTable : Table
{
    public ProgressTable(QualifiedName name, ProgressDatabase parentDatabase) : base(name, parentDatabase)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // The new column shares the parent database's engine and is registered through the base
        // overload.
        return AddColumn((TableColumn)new ProgressColumn(name, ParentDatabase.Engine));
    }
}
