/*
 * Makes every column added to a Sybase ASE table a SybaseAseColumn built with the parent
 * database's engine.
 */
using System.Linq.Expressions;
using Meta;
using MetaAdapter.Dbs.SybaseAse;
using Meta.Model;

internal sealed class SybaseAseTable(QualifiedName name, SybaseAseDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string columnName)
        => AddColumn(new SybaseAseColumn(columnName, ParentDatabase.Engine));
}
