using Meta;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>
/// Creator registers every adapter of the assembly; these engines have no server here (their
/// providers are stand-ins or their servers aren't installed), so making the adapter is the job
/// that can be tried.
/// </summary>
public sealed class CreatorTests
{
    [Theory]
    [InlineData(EngineType.Advantage)]
    [InlineData(EngineType.GuptaSqlBase)]
    [InlineData(EngineType.NexusDB)]
    [InlineData(EngineType.NuoDb)]
    [InlineData(EngineType.Pervasive)]
    [InlineData(EngineType.SQLCE)]
    [InlineData(EngineType.VistaDB)]
    [InlineData(EngineType.Teradata)]
    [InlineData(EngineType.DB2iSeries)]
    [InlineData(EngineType.Informix)]
    [InlineData(EngineType.FileMaker)]
    [InlineData(EngineType.Progress)]
    [InlineData(EngineType.QuickBooks)]
    public void NewDatabase_makes_the_adapter_of_an_engine_that_cannot_run_here(EngineType engine)
    {
        var db = Creator.NewDatabase(engine);
        Assert.NotNull(db);
        Assert.Equal(engine, db.Engine.Type);
    }
}
