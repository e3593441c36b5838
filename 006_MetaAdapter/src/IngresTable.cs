/*
 * Makes an Ingres table build its own Ingres column type, passing each new column the owning
 * database's engine.
 */
using MetaAdapter.Dbs.Ingres;
using Meta.Model;
using Meta;
using System.Data.Odbc;
using System.Data.Common;

internal sealed class IngresTable(QualifiedName name, IngresDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string name) => AddColumn(new IngresColumn(name, ParentDatabase.Engine));    
}
