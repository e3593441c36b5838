using Meta;
using ReplicationEngine.Diff;
using Xunit;

namespace ReplicationEngine.Tests;

/// <summary>
/// The diff files that a data comparison writes hold rows in RowSerializer's record layout; a
/// synchronization reads them back with the same column types.
/// </summary>
public class RowSerializerTests
{
    [Fact]
    public void AddedRow_ReadsBackEveryValueAndTheNull()
    {
        ColumnType[] types =
        [
            ColumnType.I4, ColumnType.VARCHAR, ColumnType.DECIMAL, ColumnType.DATETIME, ColumnType.GUID,
            ColumnType.BLOB, ColumnType.BOOLEAN, ColumnType.I8, ColumnType.TIMESTAMP_WITH_TZ,
        ];
        var when = new DateTime(2024, 2, 29, 13, 14, 15, DateTimeKind.Utc);
        var id = Guid.NewGuid();
        var stamp = new DateTimeOffset(2024, 3, 1, 8, 0, 0, TimeSpan.FromHours(2));
        object[] row = [42, "Grüße", 12.345m, when, id, new byte[] { 1, 2, 3 }, true, DBNull.Value, stamp];

        using var writer = new RowSerializer(types, null);
        writer.LoadValues(row, Span<object>.Empty);
        var header = DiffFileHeader.Create(wholeRows: true, targetData: false);
        byte[] bytes = writer.SerializeDiff(DiffMode.Added, header);

        using var reader = new RowSerializer(types, null);
        reader.ReadDiffRow(bytes, DiffMode.Added, header, isTo: false);

        Assert.Equal(row, reader.CurrentValues);
        Assert.Empty(reader.OtherValues);
    }

    [Fact]
    public void ChangedPartialDiff_CarriesChangedColumnsAndTheKeptKey()
    {
        ColumnType[] types = [ColumnType.I4, ColumnType.VARCHAR, ColumnType.VARCHAR];
        // Column 0 is the key, which a partial diff always carries.
        using var writer = new RowSerializer(types, [0]);
        writer.LoadValues(new object[] { 7, "new", "same" }, new object[] { 7, "old", "same" });
        writer.SetColumnMask([true, false, true]);
        var header = DiffFileHeader.Create(wholeRows: false, targetData: true);
        byte[] bytes = writer.SerializeDiff(DiffMode.Changed, header);

        using var reader = new RowSerializer(types, [0]);
        reader.ReadDiffRow(bytes, DiffMode.Changed, header, isTo: true);

        Assert.Equal(new[] { false, true, false }, reader.GetColumnMask());
        Assert.Equal(new object[] { 7, "new", DBNull.Value }, reader.CurrentValues);
        Assert.Equal(new object[] { 7, "old", DBNull.Value }, reader.OtherValues);
    }

    [Fact]
    public void Comparison_AnIntegerAgainstAFraction_IsADifference()
    {
        // A source bigint 2 against a target numeric 2.5 is a changed row, not an equal one.
        Assert.False(EqComparer.CompareValue(2L, 2.5m, ColumnType.I8, ColumnType.DECIMAL, new Options.ValueComparisonOptions()));
    }
}
