using Meta;
using MetaAdapter;
using Xunit;

namespace ReplicationEngine.Tests;

/// <summary>
/// A project's data-type mapping rules ("source=target" pairs) pick the target type of a column
/// instead of the target engine's own choice; a type no rule names is left to the engine.
/// </summary>
public class DataTypeMapperTests
{
    [Fact]
    public void MappingRule_MatchesOnlyTheSourceTypeItNames()
    {
        var source = EngineType.Postgres.CreateEngine();
        var target = EngineType.MariaDB.CreateEngine();
        var mapper = new DataTypeMapper(source, target, "int4=bigint");

        var mapped = Creator.NewColumn(source, "a");
        mapped.ParseTypeName("int4");
        var other = Creator.NewColumn(source, "b");
        other.ParseTypeName("text");

        Assert.True(mapper.HasMapping(mapped.DataType));
        Assert.False(mapper.HasMapping(other.DataType));

        mapper.ClearMappings();
        Assert.False(mapper.HasMapping(mapped.DataType));
    }
}
