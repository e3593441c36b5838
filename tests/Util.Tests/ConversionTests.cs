/*
 * Checks the extension methods that turn database answers into .NET values and .NET values into
 * SQL literal text, along with a few helpers: GUID byte order, parallel iteration, object reports,
 * TimeSpan rounding and two JSON converters. Each test calls one helper directly with fixed inputs
 * and compares the result with a literal.
 */
using System.Collections;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;
using Util.Crypto.Hashing;
using Util.Extensions;
using Util.Json.Converters;
using Xunit;

namespace Util.Tests;

/// <summary>The value conversions that the adapters read database answers and write SQL literals with.</summary>
public class ConversionTests
{
    [Theory]
    [InlineData("YES", true)]   // information_schema (PostgreSQL, MariaDB) answers YES/NO
    [InlineData("NO", false)]
    [InlineData(" yes ", true)]
    [InlineData("True", true)]
    [InlineData(1, true)]
    [InlineData(0L, false)]
    public void ToBoolean_ReadsYesNoTextAndKeepsConvertRules(object value, bool expected)
    {
        // The plain and the nullable reader get the same input, so the two must agree on every
        // case above.
        Assert.Equal(expected, value.ToBoolean());
        Assert.Equal(expected, value.ToNullableBoolean());
    }

    [Fact]
    public void ToBoolean_RejectsOtherText()
    {
        // Text that is neither yes/no nor a Boolean literal throws rather than reading as false.
        Assert.Throws<FormatException>(() => ((object)"maybe").ToBoolean());
    }

    [Fact]
    public void ToSql_FormatsDatesHandedInAsObjects()
    {
        // Typed as object so that the object overloads are the ones called.
        object dt = new DateTime(2024, 1, 15, 10, 30, 45, 123);
        Assert.Equal("2024-01-15 10:30:45.123", dt.ToSqlDateTime(3));
        // With 0 digits the .123 fraction is left out.
        Assert.Equal("2024-01-15 10:30:45", dt.ToSqlDateTime(0));
        Assert.Equal("2024-01-15", dt.ToSqlDate());
        Assert.Equal("10:30:45.123", dt.ToSqlTime());
        // Year 1200 is below the lower bound 1753, so the value is raised to the start of 1753;
        // even with 3 digits no .000 is written for the zero fraction.
        Assert.Equal("1753-01-01 00:00:00", ((object)new DateTime(1200, 5, 5)).ToSqlDateTime(3, 1753, 9999));

        object dto = new DateTimeOffset(2024, 1, 15, 10, 30, 45, TimeSpan.FromHours(2));
        // The Tz variant keeps the +02:00 offset; the plain variant on the next line drops it and
        // keeps the clock time 10:30:45 as shown.
        Assert.Equal("2024-01-15 10:30:45 +02:00", dto.ToSqlDateTimeTz());
        Assert.Equal("2024-01-15 10:30:45", dto.ToSqlDateTime());
        // A string handed in as object comes back as the same text.
        Assert.Equal("2024-01-15 10:30:45", ((object)"2024-01-15 10:30:45").ToSqlDateTime());
    }

    [Fact]
    public void AsGuidNaturalOrder_ReadsTheBytesInTheOrderTheTextShows()
    {
        var bytes = Convert.FromHexString("00112233445566778899AABBCCDDEEFF");
        // Byte 0x00 ends up as the first hex pair of the text and 0xFF as the last; ToGuid on the
        // same bytes gives a different value.
        Assert.Equal(new Guid("00112233-4455-6677-8899-aabbccddeeff"), bytes.AsGuidNaturalOrder());
        Assert.NotEqual(bytes.AsGuidNaturalOrder(), bytes.ToGuid());
    }

    [Fact]
    public void ForEachParallel_ReturnsOnlyAfterTheAsyncActionsFinish()
    {
        var done = new System.Collections.Concurrent.ConcurrentBag<int>();
        // The count is checked right after the call, with nothing awaited, so the call itself must
        // outlast the 100 ms delays of all three actions.
        new[] { 1, 2, 3 }.ForEachParallel(async i => { await Task.Delay(100); done.Add(i); });
        Assert.Equal(3, done.Count);
    }

    [Fact]
    public void ToReport_ListsTheOtherPropertiesOfATypeWithAnIndexer()
    {
        // List<string> has an indexer; the report must leave it out and still print Count with its
        // value 2.
        Assert.Contains("\"Count\": 2", new List<string> { "a", "b" }.ToReport());
    }

    [Fact]
    public void RoundMilliseconds_KeepsWholeDays()
    {
        // 3.7 s rounds up to 4 s and 3.2 s down to 3 s, and the day part of 1 stays in both
        // results.
        Assert.Equal(new TimeSpan(1, 2, 0, 4), new TimeSpan(1, 2, 0, 3, 700).RoundMilliseconds());
        Assert.Equal(new TimeSpan(1, 2, 0, 3), new TimeSpan(1, 2, 0, 3, 200).RoundMilliseconds());
    }

    [Fact]
    public void EnumMemberConverter_ReadsANumberIntoAnEnumThatIsNotInt()
    {
        var options = new JsonSerializerOptions { Converters = { new EnumMemberConverter() } };
        // The JSON holds a bare number, not a name, and the converter must still map it to the
        // enum member.
        Assert.Equal(HashAlgorithmType.Sha256, JsonSerializer.Deserialize<HashAlgorithmType>("32780", options));
    }

    [Fact]
    public void DictionaryConverter_ReadsTheObjectShapeWithNumberValues()
    {
        var options = new JsonSerializerOptions();
        // The factory is asked directly for a converter for this dictionary type.
        var converter = (JsonConverter<IDictionary>)new DictionaryConverterFactory()
            .CreateConverter(typeof(Dictionary<string, int>), options);
        var reader = new Utf8JsonReader(Encoding.UTF8.GetBytes("{\"a\":1,\"b\":2}"));
        // The reader is moved onto the opening brace first, since Read starts at the token it
        // converts.
        reader.Read();

        var data = converter.Read(ref reader, typeof(Dictionary<string, int>), options);

        Assert.Equal(new Dictionary<string, int> { ["a"] = 1, ["b"] = 2 }, data);
    }
}
