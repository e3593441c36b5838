/*
 * Table subtype for the Access engine; adding a column by name creates an AccessColumn tied to the
 * parent database's engine.
 */
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.Access;

internal sealed class AccessTable : Table
{
    public AccessTable(QualifiedName name, AccessDatabase database)
        : base(name, database)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        // The new column is handed to the base AddColumn overload, whose returned column is passed
        // back to the caller.
        return AddColumn((TableColumn)new AccessColumn(name, base.ParentDatabase.Engine));
    }
}
