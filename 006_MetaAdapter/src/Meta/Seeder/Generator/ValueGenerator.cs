/*
 * Produces one sample value for a database column, chosen by ColumnType through GetRandValue and
 * returned boxed with a CLR type that depends on the column. When the context carries a row index,
 * numeric, money, date, time, string and most large-binary generators derive the value from that
 * index. Otherwise they draw from Random.Shared, with most ranges capped near 10000. For XML, a
 * schema matched on table and column is compiled, its first global element becomes the root, and
 * children are built recursively: one pick per choice group, and leaf text from enumerations or
 * datatype codes. Random strings reuse a builder held per thread.
 */
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using Microsoft.SqlServer.Types;
using Util.Extensions;

namespace Meta.Seeder.Generator;

public partial class ValueGenerator
{
    /// <summary>
    /// Bounds for generated DateTime values; GetRandValue_DATE clamps both random and index-derived
    /// dates into this range, so an index reaching back before 1753 returns DbMinDate.
    /// </summary>
    private static readonly DateTime DbMinDate = new(1753, 1, 1);
    private static readonly DateTime DbMaxDate = new(9999, 12, 31);

    /// <summary>
    /// Pool for random strings; each position picks an index uniformly, so a character listed twice
    /// here is drawn twice as often.
    /// </summary>
    private const string RandomChars = "qwsazxcderfvbgtrhnmkiuylop1234567890";

    /// <summary>
    /// Each thread gets its own instance through ThreadStatic; GetRandValue_STRING clears it before
    /// use and copies the text out with ToString, so reuse never carries text between calls.
    /// </summary>
    [ThreadStatic] private static StringBuilder? _stringBuilder;

    /// <summary>
    /// GetRandValue_BFILE picks one of these at random for the first quoted part of its text.
    /// </summary>
    private static readonly string[] AddressesVanuatu =
    [
        "Blkt Banthi Bliut - Anabrou - Tanna",
        "Imanu Blut - Aniwa - RSL01",
        "K.Maselo Buat - Ambaka - Santo",
        "Alexis Blkt Gamelu - Vao - Malekula"
    ];

    /// <summary>
    /// GetRandValue_BFILE picks one of these at random for the final quoted part of its text.
    /// </summary>
    private static readonly string[] AddressesOtherSamples =
    [
        "25/4 Teachshire Crescent", "27 The Outlook", "405/6 Teachshire Crescent", "2 Jetty Road",
        "29 Marine Drive", "3-2A Holford Road", "1 Scene Court", "2 Scene Court"
    ];

    /// <summary>
    /// Created lazily because a ThreadStatic field initializer would run only on the first thread,
    /// leaving the field null on every other thread.
    /// </summary>
    private static StringBuilder GetStringBuilder()
    {
        return _stringBuilder ??= new StringBuilder(32);
    }

    /// <summary>
    /// The result may be long (signed integers, BIT), ulong, double, decimal (DECIMAL, money), int
    /// (YEAR, OID), bool, DateTime, DateTimeOffset, TimeSpan, byte[], Guid, string, object[]
    /// (ARRAY) or SqlGeography, and any type not listed gives null, so callers must accept each as
    /// it stands.
    /// </summary>
    public static object? GetRandValue(RandValueContext ctx)
    {
        // Math.Min(262143, 20) and similar always evaluate to 20, so those large types get 20
        // bytes or characters; IMAGE always gets 65535 bytes. Large-binary types pass the index
        // for repeatable bytes, while BINARY and VARBINARY are always random. YEAR is 1900 plus
        // the index, or 1900 to 1999. DECIMAL casts the double from GetRandValue_FLOAT.
        return ctx.ColumnType switch
        {
            ColumnType.I1 or ColumnType.I2 or ColumnType.I3 or ColumnType.I4 or ColumnType.I8
                => GetRandValue_I(ctx.ColumnType, ctx.Index),
            ColumnType.UI1 or ColumnType.UI2 or ColumnType.UI3 or ColumnType.UI4 or ColumnType.UI8
                => GetRandValue_UI(ctx.ColumnType, ctx.Index),
            ColumnType.FLOAT or ColumnType.FLOAT_binprecision or ColumnType.DOUBLE
                => GetRandValue_FLOAT(ctx.Precision, ctx.Scale, ctx.Index),
            ColumnType.YEAR => 1900 + (ctx.Index ?? Random.Shared.Next(100)), // int
            _ => ctx.ColumnType switch
            {
                ColumnType.DATE => GetRandValue_DATE(ctx.Index),
                ColumnType.DATETIME => GetRandValue_DATE(ctx.Index),
                ColumnType.DATETIME2_mssql => GetRandValue_DATE(ctx.Index),
                ColumnType.SMALLDATETIME_mssql => GetRandValue_DATE(ctx.Index),
                ColumnType.TIMESTAMP => GetRandValue_DATE(ctx.Index),
                ColumnType.TIMESTAMP_WITH_TZ => GetRandValue_TIMESTAMP_WITH_TZ(ctx.Index),
                ColumnType.TIME => GetRandValue_TIMESPAN(ctx.Index),
                ColumnType.TIMESPAN => GetRandValue_TIMESPAN(ctx.Index),
                ColumnType.BIT => (long)(Random.Shared.Next(0, 2) == 1 ? 1 : 0),
                ColumnType.BOOLEAN => (bool)(Random.Shared.Next(0, 2) == 1),
                ColumnType.BINARY => GetRandValue_BINARY(ctx.Precision, null),
                ColumnType.VARBINARY => GetRandValue_BINARY(ctx.Precision, null),
                ColumnType.VARBINARYMAX_mssql => GetRandValue_BINARY(Math.Min(262143, 20), ctx.Index),
                ColumnType.BLOB => GetRandValue_BINARY(Math.Min(262143, 20), ctx.Index),
                ColumnType.TINYBLOB_mysql => GetRandValue_BINARY(Math.Min(255, 20), ctx.Index),
                ColumnType.MEDIUMBLOB_mysql => GetRandValue_BINARY(Math.Min(131071, 20), ctx.Index),
                ColumnType.IMAGE_mssql => GetRandValue_BINARY(65535, ctx.Index),
                ColumnType.GUID => Guid.NewGuid(),
                ColumnType.DECIMAL => (decimal)GetRandValue_FLOAT(ctx.Precision, ctx.Scale, ctx.Index),
                ColumnType.MONEY_FRAC4 => GetRandValue_MONEY(ctx.Scale, ctx.Index),
                ColumnType.MONEY_FRAC2 => GetRandValue_MONEY(ctx.Scale, ctx.Index),
                ColumnType.SMALLMONEY_mssql => GetRandValue_MONEY(4, ctx.Index),
                ColumnType.TIMESTAMP_BIN => GetRandValue_TIMESTAMP_BIN(),
                ColumnType.VARBIT => GetRandValue_VARBIT(ctx.Precision),
                ColumnType.SQLVARIANT => GetRandValue_SQLVARIANT(),
                ColumnType.SET_mysql => GetRandValue_SET(),
                ColumnType.BFILE_ora => GetRandValue_BFILE(),
                ColumnType.ROWID_ora => GetRandValue_ROWID(),
                ColumnType.UROWID_ora => GetRandValue_UROWID(),
                ColumnType.INTERVAL_YEAR_MONTH => GetRandValue_YEAR2MONTH(),
                ColumnType.INTERVAL_DAY_SECOND => GetRandValue_DAY2SECOND(),
                ColumnType.CIDR_pg => GetRandValue_CIDR(),
                ColumnType.INET_pg => GetRandValue_INET(),
                ColumnType.MACADDR_pg => GetRandValue_MACADDR(),
                ColumnType.OID_pg => GetRandValue_OID(),
                ColumnType.HSTORE_pg => GetRandValue_HSTORE(),
                ColumnType.TABLE => GetRandValue_TABLE(),
                ColumnType.AssemblyType => GetRandValue_ASSEMBLY(),
                ColumnType.UserDefinedType => GetRandValue_USERDEFINED(),
                ColumnType.LONG_ora => GetRandValue_STRING(Math.Min(262143, 20), ctx.Index),
                ColumnType.RAW_ora => GetRandValue_BINARY(Math.Min(Math.Min(ctx.Precision, 20), 2000), ctx.Index),
                ColumnType.LONG_RAW_ora => GetRandValue_BINARY(Math.Min(262143, 20), ctx.Index),
                ColumnType.CHAR or ColumnType.VARCHAR or ColumnType.NCHAR or ColumnType.NVARCHAR or ColumnType.TEXT
                    or ColumnType.LONGTEXT_mysql or ColumnType.NTEXT or ColumnType.CITEXT or ColumnType.CSTRING
                    => GetRandValue_STRING(ctx.Precision, ctx.Index),
                ColumnType.VARCHARMAX_mssql or ColumnType.NVARCHARMAX_mssql or ColumnType.MEDIUMTEXT_mysql
                    or ColumnType.LONGBLOB_mysql
                    => GetRandValue_STRING(Math.Min(262143, 20), ctx.Index),
                ColumnType.TINYTEXT_mysql => GetRandValue_STRING(Math.Min(65535, 20), ctx.Index),
                ColumnType.XML => GetRandValue_XML(ctx),
                ColumnType.JSON => GetRandValue_JSON(),
                ColumnType.JSONB => GetRandValue_JSON(),
                ColumnType.HIERARCHYID => GetRandValue_HIERARCHYID(ctx.Index),
                ColumnType.INTERVAL => GetRandValue_INTERVAL(),
                ColumnType.GEOGRAPHY => GetRandValue_GEOGRAPGY(ctx.EngineType),
                ColumnType.GEOMETRY => GetRandValue_GEOMETRY(),
                ColumnType.ARRAY => GetRandValue_ARRAY(ctx.Precision),
                _ => null
            }
        };
    }

    /// <summary>
    /// With an index, the index itself comes back widened to long. Without one, the range is the
    /// type's range cut to -10000..9999, since the NextInt64 upper bound is exclusive; for I1 that
    /// gives -128..127. I8 uses long.MinValue + 1 because negating long.MinValue overflows.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static long GetRandValue_I(ColumnType type, int? index)
    {
        var typeMin = type switch
        {
            ColumnType.I1 => sbyte.MinValue,
            ColumnType.I2 => short.MinValue,
            ColumnType.I3 => -8_388_608L,
            ColumnType.I4 => int.MinValue,
            ColumnType.I8 => long.MinValue + 1
        };

        var max = index != null ? -typeMin : Math.Min(-typeMin, 10000);
        var min = index != null ? typeMin : Math.Max(typeMin, -10000);


        return index ?? Random.Shared.NextInt64(min, max);
    }

    /// <summary>
    /// A random value lies in 0 up to min(typeMax, 10000), exclusive: UI1 gives 0..254, UI4 gives
    /// 0..9999. UI8 uses long.MaxValue because NextInt64 takes long bounds. With an index, the
    /// index is cast directly.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static ulong GetRandValue_UI(ColumnType type, int? index)
    {
        var typeMax = type switch
        {
            ColumnType.UI1 => byte.MaxValue,
            ColumnType.UI2 => ushort.MaxValue,
            ColumnType.UI3 => 16_777_215L,
            ColumnType.UI4 => uint.MaxValue,
            ColumnType.UI8 => long.MaxValue
        };

        var max = index != null ? typeMax : Math.Min(typeMax, 10000);

        return (ulong)(index ?? Random.Shared.NextInt64(0, max));
    }

    /// <summary>
    /// Splits precision into integer and fraction digits. For example, precision 10 and scale 2
    /// give precision2 5, sc 2 and prec 3, so max is 1000. A random value becomes at most 999.99,
    /// and index 12345 is clamped to 999.99.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static double GetRandValue_FLOAT(int precision, int scale, int? index)
    {
        // A one-digit column with no scale and no index gets 0 or 1.
        if (index is null && precision == 1 && scale == 0)
            return Random.Shared.Next(0, 2);

        // Precision above 8 is halved first; for example, 18 becomes 9.
        var precision2 = precision > 8 ? precision / 2 : precision;
        // Scale is kept between 0 and precision2, and at most 15, because Math.Round on a double
        // throws for more than 15 digits.
        var sc = scale <= 0 ? 0 : Math.Min(Math.Min(scale, Math.Max(precision2, 0)), 15);
        var prec = precision2 - sc;
        var pow = prec > 0 ? Math.Pow(10, prec) : 1;
        // Indexed values may reach 10^prec; random ones stay below 10000 as well.
        var max = index != null ? pow : Math.Min(pow, 10000);
        var value = index ?? (Random.Shared.NextDouble() * max);
#pragma warning disable S2234 // Argument passed to method has the wrong order
        // Rounding toward zero keeps the value from rounding up past max.
        value = Math.Round(value, sc, MidpointRounding.ToZero);
#pragma warning restore S2234 // Argument passed to method has the wrong order
        // maxVal is the largest value below max with sc decimals; for example, max 1 with sc 4
        // gives 0.9999.
        var maxVal = max - (sc > 0 ? Math.Pow(10, -sc) : 0);
        return value > maxVal ? maxVal : value;
    }

    /// <summary>
    /// The index modulo 1,000,000 is mapped linearly onto -10000 up to just under 10000: index
    /// 250000 gives -5000, and 1,250,000 gives the same. A negative index falls below -10000, for
    /// example -1 gives -10000.02. The result is rounded to scale.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static decimal GetRandValue_MONEY(int scale, int? index)
    {
        return Math.Round((index.HasValue
            ? (decimal)(index.Value % 1_000_000) / new decimal(1_000_000) * new decimal(20_000) + new decimal(-10_000)
            : ((decimal)Random.Shared.NextDouble() * new decimal(20_000) + new decimal(-10_000))), scale);
    }

    /// <summary>
    /// Zero or negative length gives an empty array. The seeded path is a byte recurrence, so the
    /// same index always yields the same bytes: index 1 gives 38, then (38*31+7)&amp;0xFF = 161,
    /// and so on. Each byte depends only on the previous one.
    /// </summary>
    private static byte[] GetRandValue_BINARY(int length, int? index)
    {
        if (length <= 0) return Array.Empty<byte>();
        var v = new byte[length];

        if (index.HasValue)
        {
            var seed = index.Value;
            for (var i = 0; i < length; i++)
            {
                seed = (seed * 31 + 7) & 0xFF;
                v[i] = (byte)seed;
            }
        }
        else
        {
            Random.Shared.NextBytes(v);
        }

        return v;
    }

    /// <summary>
    /// An indexed string is the index's invariant decimal digits cut to precision, for example
    /// 12345 at precision 3 gives "123". It may be shorter than precision. A random string is
    /// min(precision, 20) characters from RandomChars.
    /// </summary>
    private static string GetRandValue_STRING(int precision, int? index)
    {
        if (precision <= 0) return string.Empty;

        if (index.HasValue)
        {
            var s = index.Value.ToString(CultureInfo.InvariantCulture);
            return s.Length <= precision ? s : s[..precision];
        }

        var len = Math.Min(precision, 20);
        var sb = GetStringBuilder();
        sb.Clear();
        sb.EnsureCapacity(len);
        var rnd = Random.Shared;

        for (var i = 0; i < len; i++)
            sb.Append(RandomChars[rnd.Next(0, RandomChars.Length)]);

        return sb.ToString();
    }

    /// <summary>
    /// The random branch goes back 0 to 4999 days and keeps the current time of day. The indexed
    /// branch starts at midnight today, so index 0 is today and a negative index moves forward.
    /// Both depend on the day the run happens.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static DateTime GetRandValue_DATE(int? index)
    {
        // Same clamp applies regardless of the seeded branch
        var value = index == null
            ? DateTime.Now.AddDays(-Random.Shared.Next(0, 10000 / 2))
            : DateTime.Now.Date.AddDays(-index.Value);

        // Clamping keeps results inside the range most engines' datetime types accept.
        if (value < DbMinDate)
            return DbMinDate;

        return value > DbMaxDate ? DbMaxDate : value;
    }

    /// <summary>
    /// A random UTC instant is moved to a random offset of -720 to 839 minutes; ToOffset changes
    /// only how the instant is shown, not the instant itself.
    /// </summary>
    private static DateTimeOffset GetRandValue_TIMESTAMP_WITH_TZ(int? index)
    {
        if (index == null)
        {
            var temp = DateTime.UtcNow
                .AddDays(-Random.Shared.Next(0, 10000 / 2))
                .AddHours(Random.Shared.Next(0, 24))
                .AddMinutes(Random.Shared.Next(0, 60))
                .AddSeconds(Random.Shared.Next(0, 60));

            return new DateTimeOffset(temp, TimeSpan.Zero)
                .ToOffset(TimeSpan.FromMinutes(Random.Shared.Next(-12 * 60, 14 * 60)));
        }

        // Index 5 gives today minus 5 days at 05:15:35 and offset (55 % 1560) - 720 = -665
        // minutes.
        var seed = index.Value;
        // Kind is set to Unspecified because DateTimeOffset rejects a Utc-kind DateTime paired
        // with a non-zero offset; the clock fields are then read in the seeded offset.
        var seeded = DateTime.SpecifyKind(DateTime.UtcNow.Date, DateTimeKind.Unspecified)
            .AddDays(-seed)
            .AddHours(seed % 24)
            .AddMinutes((seed * 3) % 60)
            .AddSeconds((seed * 7) % 60);

        // Seeded offset in minutes: (index * 11) % 1560 gives 0..1559, minus 720 gives -720..839
        var offsetMinutes = (seed * 11) % 1560 - 720;

        return new DateTimeOffset(seeded, TimeSpan.FromMinutes(offsetMinutes));
    }

    /// <summary>
    /// Index 90 gives 00:01:30; a random value is 1 to 86399 seconds.
    /// </summary>
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private static TimeSpan GetRandValue_TIMESPAN(int? index)
    {
        return TimeSpan.FromSeconds(index ?? Random.Shared.Next(1, 86400)); // max 1 day
    }

    /// <summary>
    /// Always 8 random bytes; no index is taken.
    /// </summary>
    private static byte[] GetRandValue_TIMESTAMP_BIN()
    {
        return GetRandValue_BINARY(8, null);
    }

    /// <summary>
    /// Produces precision random bytes, or an empty array when precision is 0 or less.
    /// </summary>
    private static byte[] GetRandValue_VARBIT(int precision)
    {
        return GetRandValue_BINARY(precision, null);
    }



    /// <summary>
    /// Same range as GetRandValue_TIMESPAN, but it never uses the row index.
    /// </summary>
    // A hierarchy id in its text form, one node per row: /1/, /2/, ...
    private static string GetRandValue_HIERARCHYID(int? index) => $"/{(index ?? 0) + 1}/";

    private static TimeSpan GetRandValue_INTERVAL()
    {
        return TimeSpan.FromSeconds(Random.Shared.Next(1, 86400)); // max 1 day
    }



    /// <summary>
    /// Builds an object with key "test" holding 10 random characters, a second key formed from
    /// "test" plus 10 random characters, and an array whose single item is a quoted string of 5
    /// random characters.
    /// </summary>
    private static string GetRandValue_JSON()
    {
        var err = GetRandValue_STRING(10, null);
        var c = GetRandValue_STRING(10, null);
        var e = GetRandValue_STRING(5, null);
        return "{\"test\": \"" + err + "\", \"test" + c + "\": [\"" + e + "\"]}";
    }

    /// <summary>
    /// Invariant culture keeps '.' as the decimal separator whatever the thread culture, because
    /// commas separate the points; x values fall in 0..180 and y values in 0..90.
    /// </summary>
    private static string GetRandValue_GEOMETRY()
    {
        var rnd = Random.Shared;
        return string.Create(CultureInfo.InvariantCulture, $"LINESTRING({rnd.NextDouble() * 180} {rnd.NextDouble() * 90}, {rnd.NextDouble() * 180} {rnd.NextDouble() * 90})");
    }

    /// <summary>
    /// Each of the three forms is equally likely: integer text from 1 to 999, a single-quoted
    /// 10-character string, or "1" or "0".
    /// </summary>
    private static string GetRandValue_SQLVARIANT()
    {
        return Random.Shared.Next(3) switch
        {
            0 => Random.Shared.Next(1, 1000).ToString(),
            1 => $"'{GetRandValue_STRING(10, null)}'",
            _ => Random.Shared.Next(0, 2) == 1 ? "1" : "0"
        };
    }

    /// <summary>
    /// Combines a random pick from each address array with a number from 1000 to 9998.
    /// </summary>
    private static string GetRandValue_BFILE()
    {
        var rnd = Random.Shared;
        return $"FILEOPEN('{AddressesVanuatu[rnd.Next(AddressesVanuatu.Length)]}', {rnd.Next(1000, 9999)}, '{AddressesOtherSamples[rnd.Next(AddressesOtherSamples.Length)]}')";
    }

    /// <summary>
    /// Three independent 5-character random strings joined by hyphens.
    /// </summary>
    private static string GetRandValue_SET()
    {
        return $"{GetRandValue_STRING(5, null)}-{GetRandValue_STRING(5, null)}-{GetRandValue_STRING(5, null)}";
    }

    /// <summary>
    /// Guid text in the default 36-character hyphenated form.
    /// </summary>
    private static string GetRandValue_ROWID()
    {
        return Guid.NewGuid().ToString();
    }

    private static string GetRandValue_UROWID()
    {
        return Guid.NewGuid().ToString();
    }

    /// <summary>
    /// Next's upper bound is exclusive, so both parts range from 1 to 11.
    /// </summary>
    private static string GetRandValue_YEAR2MONTH()
    {
        var rnd = Random.Shared;
        return $"{rnd.Next(1, 12)}-{rnd.Next(1, 12)}";
    }

    /// <summary>
    /// The parts range over 1..29, 1..22, 1..58 and 1..58, in order.
    /// </summary>
    private static string GetRandValue_DAY2SECOND()
    {
        var rnd = Random.Shared;
        return $"{rnd.Next(1, 30)}-{rnd.Next(1, 23)}-{rnd.Next(1, 59)}-{rnd.Next(1, 59)}";
    }

    /// <summary>
    /// Three dot-separated numbers: two from 0..255, then one from 16..31.
    /// </summary>
    private static string GetRandValue_CIDR()
    {
        var rnd = Random.Shared;
        return $"{rnd.Next(0, 256)}.{rnd.Next(0, 256)}.{rnd.Next(16, 32)}";
    }

    /// <summary>
    /// Two dot-separated numbers, each from 0 to 255.
    /// </summary>
    private static string GetRandValue_INET()
    {
        var rnd = Random.Shared;
        return $"{rnd.Next(0, 256)}.{rnd.Next(0, 256)}";
    }

    /// <summary>
    /// Six random bytes written as uppercase two-digit hex and joined by colons.
    /// </summary>
    private static string GetRandValue_MACADDR()
    {
        var rnd = Random.Shared;
        var bytes = new byte[6];
        rnd.NextBytes(bytes);
        return $"{bytes[0]:X2}:{bytes[1]:X2}:{bytes[2]:X2}:{bytes[3]:X2}:{bytes[4]:X2}:{bytes[5]:X2}";
    }

    /// <summary>
    /// Two pairs that share the key "test", each with a value from 1 to 99.
    /// </summary>
    private static string GetRandValue_HSTORE()
    {
        var rnd = Random.Shared;
        return $"test=>{rnd.Next(1, 100)}, test=>{rnd.Next(1, 100)}";
    }

    /// <summary>
    /// "test" followed by a number from 1000 to 9998; GetRandValue_ASSEMBLY and
    /// GetRandValue_USERDEFINED produce the same form.
    /// </summary>
    private static string GetRandValue_TABLE()
    {
        return $"test{Random.Shared.Next(1000, 9999)}";
    }

    private static string GetRandValue_ASSEMBLY()
    {
        return $"test{Random.Shared.Next(1000, 9999)}";
    }

    private static string GetRandValue_USERDEFINED()
    {
        return $"test{Random.Shared.Next(1000, 9999)}";
    }

    /// <summary>
    /// Returns an int from 1000 to 9998, not a string.
    /// </summary>
    private static int GetRandValue_OID()
    {
        return Random.Shared.Next(1000, 9999);
    }

    /// <summary>
    /// Fills length slots with 5-character random strings; length 0 gives an empty array, and a
    /// negative length makes the allocation throw OverflowException.
    /// </summary>
    private static object[] GetRandValue_ARRAY(int length)
    {
        var output = new object[length];
        for (var gen = 0; gen < length; gen++)
            output[gen] = GetRandValue_STRING(5, null);

        return output;
    }

    /// <summary>
    /// Fill spatial field
    /// https://www.mssqltips.com/sqlservertip/3066/using-sql-server-2008-geometry-and-geography-spatial-types-in-net-applications/
    /// </summary>
    private static object GetRandValue_GEOGRAPGY(EngineType engineType)
    {
        // The point uses SRID 4326, with latitude drawn from -90 to 90 and longitude from -180 to
        // 180.
        var rnd = Random.Shared;
        //Format of Geography is (Latitude, Longitude)
        var geog = SqlGeography.Point(rnd.NextDouble() * 180 - 90, rnd.NextDouble() * 360 - 180, 4326);

        // SQL Server engines receive the SqlGeography object itself; every other engine gets its
        // well-known-text form from ToString.
        var isSql = engineType is
            EngineType.SqlAzure or
            EngineType.SQLServer or
            EngineType.AzureSqlHyperscale;

        return isSql
            ? geog
            : geog.ToString();
    }

    /// <summary>
    /// Returns the first non-empty target namespace among the compiled schemas, or an empty string
    /// when none declares one.
    /// </summary>
    private static string? GetNameSpace(string xml)
    {
        var schemaSet = createSchemaSet(xml);
        foreach (var schema in schemaSet.Schemas().OfType<XmlSchema>())
            if (!string.IsNullOrEmpty(schema.TargetNamespace))
                return schema.TargetNamespace;

        return string.Empty;
    }

    /// <summary>
    /// Null resolvers stop includes and imports from being fetched, and DTDs are ignored.
    /// XmlSchema.Read with no handler throws on a malformed schema. Compile fills
    /// ElementSchemaType, AttributeSchemaType and AttributeUses, which the builders below read.
    /// Each caller parses its own copy.
    /// </summary>
    private static XmlSchemaSet createSchemaSet(string xml)
    {
        var schema = new XmlSchemaSet { XmlResolver = null };

        using var textReader = new StringReader(xml);
        using var xmlReader = XmlReader.Create(textReader,
            new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null });
        schema.Add(XmlSchema.Read(xmlReader, null)!);
        schema.Compile();

        return schema;
    }

    /// <summary>
    /// The loop returns on its first pass: the first global element of the first schema, or null
    /// when that schema declares none.
    /// </summary>
    private static string? GetElementName(string xmlSchema, string nameSpace)
    {
        var schemaSet = createSchemaSet(xmlSchema);

        foreach (var schema in schemaSet.Schemas().OfType<XmlSchema>())
        {
            var firstOrDefault = schema.Elements.Values.OfType<XmlSchemaElement>().FirstOrDefault();
            if (firstOrDefault is not null)
                return firstOrDefault.QualifiedName.Name;

            return schema.Elements.Values.OfType<XmlSchemaElement>()
                .FirstOrDefault(e => e.QualifiedName.Namespace == nameSpace)?.QualifiedName.Name;
        }

        return string.Empty;
    }

    /// <summary>
    /// The first collection whose Name equals the table name and whose ColumnName equals the column
    /// wins. Without a match, the result is a fixed pair of GEN-VALUE elements with random
    /// attribute values.
    /// </summary>
    private static string GetRandValue_XML(RandValueContext ctx)
    {
        var schemaColl = ctx.XmlCollections.FirstOrDefault(x =>
            x.Name == ctx.TableName && x.ColumnName == ctx.ColumnName);
        if (schemaColl is null)
            return $"<GEN-VALUE test_attr_1=\"{GetRandValue_STRING(10, null)}\" test_attr_2=\"{GetRandValue_STRING(10, null)}\" >{GetRandValue_STRING(5, null)}</GEN-VALUE><GEN-VALUE test_attr_1=\"{GetRandValue_STRING(30, null)}\" />";

        return GetRandomXMLValue(schemaColl.Schema);
    }

    /// <summary>
    /// Resolves the namespace and root name, then compiles the schema again to find the root
    /// declaration by local name. It builds the document under that root and writes it as indented
    /// text.
    /// </summary>
    private static string GetRandomXMLValue(string schemaXml)
    {
        var nameSpace = GetNameSpace(schemaXml)!;
        var rootName = GetElementName(schemaXml, nameSpace);
        var schemaSet = createSchemaSet(schemaXml);
        var doc = new XmlDocument();

        var rootElementDecl = schemaSet.Schemas().OfType<XmlSchema>().SelectMany(s => s.Elements.Values.OfType<XmlSchemaElement>())
            .FirstOrDefault(e => e.QualifiedName.Name == rootName);

        // A schema with no matching global element produces an empty string.
        if (rootElementDecl == null) return string.Empty;

        // The root goes into the target namespace when one exists, so descendants created with the
        // same namespace need no prefix.
        var rootElement = string.IsNullOrEmpty(nameSpace)
            ? doc.CreateElement(rootElementDecl.QualifiedName.Name)
            : doc.CreateElement(rootElementDecl.QualifiedName.Name, nameSpace);

        doc.AppendChild(rootElement);

        BuildXmlFromSchemaElement(doc, rootElement, rootElementDecl, schemaSet);

        // Wrap in StringWriter to capture the output
        using var writer = new StringWriter();
        // The document has no declaration node, so the output starts directly at the root element.
        using var xmlTextWriter = new XmlTextWriter(writer) { Formatting = Formatting.Indented };

        // Write the document to the writer
        doc.WriteTo(xmlTextWriter);

        // Return the string content
        return writer.ToString();
    }

    /// <summary>
    /// Fills only the root's children. A root with a simple type gets no content, and content kinds
    /// other than sequence or choice, such as all, add nothing.
    /// </summary>
    private static void BuildXmlFromSchemaElement(XmlDocument doc, XmlElement parent, XmlSchemaElement schemaElement,
        XmlSchemaSet schemaSet)
    {
        if (schemaElement.ElementSchemaType is not XmlSchemaComplexType complexType) return;

        switch (complexType.ContentTypeParticle)
        {
            case XmlSchemaSequence seq:
            {
                // Each element item is appended once, whatever its occurrence bounds; nested
                // groups and wildcards are skipped because only XmlSchemaElement items are
                // handled.
                foreach (var item in seq.Items)
                    if (item is XmlSchemaElement seqElement)
                        AppendSchemaElement(doc, parent, seqElement, schemaSet);

                break;
            }
            case XmlSchemaChoice choice:
            {
                // Exactly one element of the choice is picked uniformly at random.
                var choiceElements = choice.Items.OfType<XmlSchemaElement>().ToList();
                if (choiceElements.Count > 0)
                    AppendSchemaElement(doc, parent, choiceElements[Random.Shared.Next(choiceElements.Count)],
                        schemaSet);

                break;
            }
        }
    }

    /// <summary>
    /// Creates the element in its own qualified namespace and appends it before filling it.
    /// Simple-typed elements get text; complex ones get attributes and then recurse into a sequence
    /// or choice as BuildXmlFromSchemaElement does, leaving out an optional sequence element whose
    /// name is already open among its ancestors.
    /// </summary>
    private static void AppendSchemaElement(XmlDocument doc, XmlElement parent, XmlSchemaElement schemaElement,
        XmlSchemaSet schemaSet)
    {
        var element = string.IsNullOrEmpty(schemaElement.QualifiedName.Namespace)
            ? doc.CreateElement(schemaElement.QualifiedName.Name)
            : doc.CreateElement(schemaElement.QualifiedName.Name, schemaElement.QualifiedName.Namespace);

        parent.AppendChild(element);

        if (schemaElement.ElementSchemaType is not XmlSchemaComplexType complexType)
        {
            element.InnerText = GetValueForSchemaType(schemaElement.ElementSchemaType!, schemaElement, schemaSet);
            return;
        }

        // Attribute values come from each attribute's own compiled type, so enumerations on
        // attributes are honoured too.
        if (complexType.AttributeUses.Count > 0)
            foreach (XmlSchemaAttribute attr in complexType.AttributeUses.Values)
                element.SetAttribute(
                    attr.QualifiedName.Name,
                    GetValueForSchemaType(attr.AttributeSchemaType!, schemaElement, schemaSet
                    ));

        switch (complexType.ContentTypeParticle)
        {
            case XmlSchemaSequence seq:
            {
                foreach (var item in seq.Items)
                    if (item is XmlSchemaElement seqElement &&
                        !(seqElement.MinOccurs == 0 && IsOpenAmongAncestors(element, seqElement)))
                        AppendSchemaElement(doc, element, seqElement, schemaSet);

                break;
            }
            case XmlSchemaChoice choice:
            {
                var choiceElements = choice.Items.OfType<XmlSchemaElement>().ToList();
                if (choiceElements.Count > 0)
                    AppendSchemaElement(doc, element, choiceElements[Random.Shared.Next(choiceElements.Count)],
                        schemaSet);

                break;
            }
        }
    }

    private static bool IsOpenAmongAncestors(XmlElement element, XmlSchemaElement decl)
    {
        for (XmlNode? node = element; node is XmlElement current; node = current.ParentNode)
            if (current.LocalName == decl.QualifiedName.Name && current.NamespaceURI == decl.QualifiedName.Namespace)
                return true;

        return false;
    }

    /// <summary>
    /// Enumeration facets win over the datatype: one listed value is returned as is. Otherwise the
    /// type code picks a generator, and unmapped codes or a missing datatype return fixed marker
    /// text.
    /// </summary>
    private static string GetValueForSchemaType(XmlSchemaType schemaType, XmlSchemaElement elementDecl,
        XmlSchemaSet schemaSet)
    {
        if (schemaType is XmlSchemaSimpleType { Content: XmlSchemaSimpleTypeRestriction restriction })
        {
            var enumValues = restriction.Facets.OfType<XmlSchemaEnumerationFacet>().Select(f => f.Value).ToList();
            if (enumValues.Count > 0)
                return enumValues[Random.Shared.Next(enumValues.Count)]!;
        }

        if (schemaType.Datatype is null)
            return "<GEN-VALUE test_attr_1=\"GET_DATATYPE_VALUE_IS_NULL\" />";

        // Decimal calls GetRandValue_FLOAT(4, 4): precision2 4, sc 4, prec 0, so max is 1 and
        // values run from 0 to 0.9999. Int gives -10000..9999, GYear 1000..4999 and GMonth --01..--12.
        var value = schemaType.Datatype.TypeCode switch
        {
            XmlTypeCode.String => GetRandValue_STRING(10, null),
            XmlTypeCode.Date => GetRandValue_DATE(null).ToSqlDate(),
            XmlTypeCode.Int => GetRandValue_I(ColumnType.I4, null).ToString(),
            XmlTypeCode.Decimal => GetRandValue_FLOAT(4, 4, null).ToString(CultureInfo.InvariantCulture),
            XmlTypeCode.GYear => Random.Shared.Next(1000, 5000).ToString(),
            XmlTypeCode.GMonth => $"--{Random.Shared.Next(1, 13):D2}",
            _ => "GET_DATATYPE_VALUE_FAILURE"
        };

        return value;
    }
}
