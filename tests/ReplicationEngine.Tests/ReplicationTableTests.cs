using Meta;
using ReplicationEngine.Options;
using Util;
using Xunit;

namespace ReplicationEngine.Tests;

/// <summary>
/// A conversion table takes index and foreign-key creation from the project only while its rows
/// are replaced (Everything, None); copy modes that keep the target's rows create neither, as the
/// settings' own rule for Append and Delta has it.
/// </summary>
public class ReplicationTableTests
{
    [Theory]
    [InlineData(DataCopying.Everything, true)]
    [InlineData(DataCopying.None, true)]
    [InlineData(DataCopying.Append, false)]
    [InlineData(DataCopying.Delta, false)]
    public void ConfigureForOperation_CreatesIndexesOnlyWhenTheRowsAreReplaced(DataCopying copying, bool creates)
    {
        var settings = new ReplicationSettings(ReplicationProjectType.Conversion);
        settings.SetIndexesEnabled(true);
        settings.SetForeignKeysEnabled(true);
        settings.SetDataCopying(copying);
        var table = new ReplicationTable(ReplicationProjectType.Conversion, new QualifiedName("t"));

        table.ConfigureForOperation(ReplicationProjectType.Conversion, ReplicationOperation.Conversion, settings);

        Assert.Equal(creates, table.GetCreateIndexes());
        Assert.Equal(creates, table.GetCreateForeignKeys());
    }
}
