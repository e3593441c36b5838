using Meta;
using Xunit;

namespace MetaAdapter.Tests;

/// <summary>The virtual seeding source needs no server: each table reads as its sample rows.</summary>
public sealed class VirtualSeedingJobsTests
{
    [Fact]
    public void A_table_reads_as_its_three_sample_rows()
    {
        var db = Creator.NewDatabase(new ConnInfo(EngineType.VirtualSeeding));
        using var reader = db.GetTableReader(new QualifiedName("int"), ["name"], [], null);
        var values = new List<object>();
        while (reader.Read())
            values.Add(reader.GetValue(0));

        Assert.Equal(3, values.Count);
        Assert.Equal(3, values.Distinct().Count());
    }
}
