/*
 * Makes a NexusDB table build its own NexusDB column type, passing each new column the owning
 * database's engine.
 */
using MetaAdapter.Dbs.NexusDb;
using Meta;
using Sap.Data.SQLAnywhere;
using Meta.Model;
using NexusDB.ADOProvider;

internal sealed class NexusDbTable(QualifiedName name, NexusDbDatabase db) : Table(name, db)
{
    public override TableColumn AddColumn(string name) => AddColumn(new NexusDbColumn(name, ParentDatabase.Engine));    
}
