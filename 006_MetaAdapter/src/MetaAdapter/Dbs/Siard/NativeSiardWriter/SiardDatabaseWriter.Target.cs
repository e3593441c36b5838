/*
 * The archive that SiardDatabaseWriter fills, which its constructor sets.
 */
namespace MetaAdapter.Dbs.Siard.NativeSiardWriter;

public partial class SiardDatabaseWriter
{
    public SiardDatabase TargetDb { get; }
}
