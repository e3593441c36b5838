/*
 * A table whose added columns are SybaseAsa columns.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.SybaseAsa;

internal sealed class SybaseAsaTable : Table
{
    public SybaseAsaTable(QualifiedName name, SybaseAsaDatabase parentDatabase) : base(name, parentDatabase)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // The new column shares the parent database's engine and is registered through the base
        // overload.
        return AddColumn((TableColumn)new SybaseAsaColumn(name, ParentDatabase.Engine));
    }
}
