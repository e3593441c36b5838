/*
 * Table subtype for virtual seeding. Named columns are created as VirtualSeedingColumn on the
 * parent engine, and a column can also be looked up by its ordinal.
 */
using System.Linq;
using Meta;
using Meta.Model;
using MetaAdapter.Dbs.VirtualSeeding;

internal sealed class VirtualSeedingTable : Table
{
    public VirtualSeedingTable(QualifiedName name, VirtualSeedingDatabase database)
        : base(name, database)
    {
    }

    public override TableColumn AddColumn(string name)
    {
        return AddColumn((TableColumn)new VirtualSeedingColumn(name, base.ParentDatabase.Engine));
    }

    public VirtualSeedingColumn FindColumnByOrdinal(int ordinal)
    {
        // Returns the first column with that ordinal, or null if none has it. Cast throws
        // InvalidCastException on reaching any column of another type before a match.
        return Columns.Cast<VirtualSeedingColumn>().FirstOrDefault(column => column.Ordinal == ordinal);
    }
}
