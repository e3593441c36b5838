/*
 * Produces up to three rows of fixed sample data for a list of column types, one row per call to
 * Advance. Each call maps every column through GetSampleValue, which looks up a three-element
 * sample array for the column's type in GetSamples and takes the entry at the current row index.
 * The finished row is stored for GetValue and GetValues. The sample builders return numbers at
 * type limits, dates and times, GUIDs, hierarchy ids, and strings and byte arrays of set lengths
 * made by cycling a pattern. Row state lives in the values and rowIndex fields, so Advance must
 * run before any value is read.
 */
#pragma warning disable

using System.Linq;

internal sealed class SampleRowGenerator
{
	/// <summary>
	/// Holds the row most recently built by Advance, with one entry per column in the same order as
	/// columns. It is null until the first Advance call, and each later call replaces the whole
	/// array rather than editing it.
	/// </summary>
	private global::System.Object[]? values;

	/// <summary>
	/// Counts the rows built so far, from 0 to 3. GetSampleValue reads it before Advance increments
	/// it, so the first row takes sample index 0, the second index 1 and the third index 2.
	/// </summary>
	private global::System.Int32 rowIndex;

	/// <summary>
	/// Column descriptors in row order, kept as given and never copied. Advance dereferences it, so
	/// a null here makes Select throw ArgumentNullException on the first Advance.
	/// </summary>
	private readonly global::Meta.ColumnDataType[]? columns;

	internal SampleRowGenerator(global::Meta.ColumnDataType[]? a)
	{
		this.columns = a;
	}

	/// <summary>
	/// Returns the current row array itself, not a copy. Before the first Advance it returns null.
	/// </summary>
	internal global::System.Object[]? GetValues()
		=> values;

	private void SetValues(global::System.Object[]? a)
		=> values = a;

	/// <summary>
	/// Reads one column of the current row by position. Before the first Advance the stored array
	/// is null, so this throws NullReferenceException, because the null-forgiving operator only
	/// silences the warning. An index outside the column count throws IndexOutOfRangeException.
	/// </summary>
	public global::System.Object GetValue(global::System.Int32 a)
		=> GetValues()![a];

	/// <summary>
	/// Builds the next row from the samples at the current row index and stores it, then moves the
	/// index on.
	/// </summary>
	internal global::System.Boolean Advance()
	{
		// After three rows every sample index has been used, so further calls stop here and leave
		// the last row in place.
		if (rowIndex >= 3)
		{
			return false;
		}

		// Calls GetSampleValue once per column while rowIndex still holds the old value. Every
		// call rebuilds that type's whole sample array, so a large binary column recomputes its
		// hashes for each row.
		SetValues(columns!.Select(GetSampleValue).ToArray());
		rowIndex++;
		return true;
	}

	/// <summary>
	/// Maps a column type to its three sample values, in row order. MONEY_FRAC2 and MONEY_FRAC4
	/// share MoneySamples, and several text and binary types share the same helper. Any enum value
	/// not listed throws SwitchExpressionException carrying the unmatched value.
	/// </summary>
	private global::System.Object[]? GetSamples(global::Meta.ColumnType a)
		=> a switch
		{
			global::Meta.ColumnType.UI1 => UI1Samples(),
			global::Meta.ColumnType.I1 => I1Samples(),
			global::Meta.ColumnType.I2 => I2Samples(),
			global::Meta.ColumnType.UI2 => UI2Samples(),
			global::Meta.ColumnType.I3 => I3Samples(),
			global::Meta.ColumnType.UI3 => UI3Samples(),
			global::Meta.ColumnType.I4 => I4Samples(),
			global::Meta.ColumnType.UI4 => UI4Samples(),
			global::Meta.ColumnType.I8 => I8Samples(),
			global::Meta.ColumnType.UI8 => UI8Samples(),
			global::Meta.ColumnType.FLOAT => FloatSamples(),
			global::Meta.ColumnType.FLOAT_binprecision => FloatBinPrecisionSamples(),
			global::Meta.ColumnType.DOUBLE => DoubleSamples(),
			global::Meta.ColumnType.DECIMAL => DecimalSamples(),
			global::Meta.ColumnType.DATE => DateSamples(),
			global::Meta.ColumnType.DATETIME => DateTimeSamples(),
			global::Meta.ColumnType.TIME => TimeSamples(),
			global::Meta.ColumnType.TIMESTAMP => TimestampSamples(),
			global::Meta.ColumnType.TIMESTAMP_BIN => TimestampBinSamples,
			global::Meta.ColumnType.YEAR => YearSamples(),
			global::Meta.ColumnType.CHAR => CharSamples(),
			global::Meta.ColumnType.VARCHAR => VarCharSamples(),
			global::Meta.ColumnType.NCHAR => NCharSamples(),
			global::Meta.ColumnType.NVARCHAR => NVarCharSamples(),
			global::Meta.ColumnType.BIT => BitSamples(),
			global::Meta.ColumnType.BOOLEAN => BooleanSamples(),
			global::Meta.ColumnType.BINARY => BinarySamples(),
			global::Meta.ColumnType.VARBINARY => VarBinarySamples(),
			global::Meta.ColumnType.TEXT => TextSamples(),
			global::Meta.ColumnType.TINYBLOB_mysql => TinyBlobSamples(),
			global::Meta.ColumnType.TINYTEXT_mysql => TinyTextSamples(),
			global::Meta.ColumnType.MEDIUMBLOB_mysql => MediumBlobSamples(),
			global::Meta.ColumnType.MEDIUMTEXT_mysql => MediumTextSamples(),
			global::Meta.ColumnType.LONGBLOB_mysql => LongBlobSamples(),
			global::Meta.ColumnType.LONGTEXT_mysql => LongTextSamples(),
			global::Meta.ColumnType.BLOB => BlobSamples(),
			global::Meta.ColumnType.GUID => GuidSamples(),
			global::Meta.ColumnType.MONEY_FRAC2 => MoneySamples(),
			global::Meta.ColumnType.MONEY_FRAC4 => MoneySamples(),
			global::Meta.ColumnType.SMALLMONEY_mssql => SmallMoneySamples(),
			global::Meta.ColumnType.NTEXT => NTextSamples(),
			global::Meta.ColumnType.IMAGE_mssql => ImageSamples(),
			global::Meta.ColumnType.SMALLDATETIME_mssql => SmallDateTimeSamples(),
			global::Meta.ColumnType.SQLVARIANT => SqlVariantSamples,
			global::Meta.ColumnType.DATETIME2_mssql => DateTime2Samples(),
			global::Meta.ColumnType.HIERARCHYID => HierarchyIdSamples(),
			global::Meta.ColumnType.GEOGRAPHY => GeographySamples,
			global::Meta.ColumnType.GEOMETRY => GeometrySamples,
			global::Meta.ColumnType.VARBINARYMAX_mssql => VarBinaryMaxSamples(),
			global::Meta.ColumnType.VARCHARMAX_mssql => VarCharMaxSamples(),
			global::Meta.ColumnType.NVARCHARMAX_mssql => NVarCharMaxSamples(),
			global::Meta.ColumnType.XML => XmlSamples,
			global::Meta.ColumnType.ARRAY => ArraySamples(),
			global::Meta.ColumnType.ENUM => EnumSamples,
			global::Meta.ColumnType.SET_mysql => SetSamples,
			global::Meta.ColumnType.LONG_ora => LongOraSamples(),
			global::Meta.ColumnType.RAW_ora => RawSamples(),
			global::Meta.ColumnType.LONG_RAW_ora => LongRawSamples(),
			global::Meta.ColumnType.INTERVAL_YEAR_MONTH => IntervalYearMonthSamples,
			global::Meta.ColumnType.INTERVAL_DAY_SECOND => IntervalDaySecondSamples,
			global::Meta.ColumnType.BFILE_ora => BfileSamples,
			global::Meta.ColumnType.TIMESTAMP_WITH_TZ => TimestampWithTzSamples(),
			global::Meta.ColumnType.TIMESPAN => TimeSpanSamples(),
			global::Meta.ColumnType.ROWID_ora => RowIdSamples,
			global::Meta.ColumnType.UROWID_ora => URowIdSamples,
			global::Meta.ColumnType.INTERVAL => IntervalSamples,
			global::Meta.ColumnType.CIDR_pg => CidrSamples(),
			global::Meta.ColumnType.CITEXT => CitextSamples(),
			global::Meta.ColumnType.HSTORE_pg => HstoreSamples,
			global::Meta.ColumnType.INET_pg => InetSamples(),
			global::Meta.ColumnType.MACADDR_pg => MacAddrSamples(),
			global::Meta.ColumnType.OID_pg => OidSamples,
			global::Meta.ColumnType.JSON => JsonSamples,
			global::Meta.ColumnType.JSONB => JsonbSamples,
			global::Meta.ColumnType.TABLE => TableSamples,
			global::Meta.ColumnType.AssemblyType => AssemblyTypeSamples,
			global::Meta.ColumnType.CSTRING => CstringSamples(),
			_ => throw new global::System.Runtime.CompilerServices.SwitchExpressionException(a),
		};

	/// <summary>
	/// Fills a new array of length b by cycling through the pattern a. For example, a 16-byte
	/// pattern with b = 100 gives output byte 20 = a[20 % 16] = a[4]. With b = 0 the result is
	/// empty and a is never read. An empty pattern with b &gt; 0 throws DivideByZeroException from
	/// the modulo.
	/// </summary>
	private static global::System.Byte[] Repeat(global::System.Byte[] a, global::System.UInt32 b)
	{
		global::System.Byte[] c = new global::System.Byte[b];

		// The loop compares the Int32 index against a UInt32 length, so both operands are promoted
		// to Int64.
		for (global::System.Int32 d = 0; d < b; d++)
		{
			c[d] = a[d % a.Length];
		}

		return c;
	}

	/// <summary>
	/// The string form of the byte Repeat above. For example, pattern "abc" with b = 7 gives
	/// "abcabca". It has the same empty-pattern and zero-length rules.
	/// </summary>
	private static global::System.String Repeat(global::System.String a, global::System.UInt32 b)
	{
		global::System.Char[] c = new global::System.Char[b];
		for (global::System.Int32 d = 0; d < b; d++)
		{
			c[d] = a[d % a.Length];
		}

		return new global::System.String(c);
	}

	/// <summary>
	/// Encodes the text as ASCII, takes its 16-byte MD5 digest and cycles that digest out to b
	/// bytes. The same text and length always give the same bytes, so sample rows repeat from run
	/// to run.
	/// </summary>
	private static global::System.Byte[] HashBytes(global::System.String a, global::System.UInt32 b)
		=> Repeat(global::System.Security.Cryptography.MD5.HashData(global::System.Text.Encoding.ASCII.GetBytes(a)), b);

	/// <summary>
	/// Boxed doubles shared by the float, double, decimal and money types. The decimal and money
	/// columns therefore also receive Double values, not Decimal values.
	/// </summary>
	private static global::System.Object[] CreateFloatingSamples()
		=> ([3.14159, -123456.789, 123456.789]);

	/// <summary>
	/// Passes 123456 to CreateBinarySamples, which gives lengths 123456 / 5 = 24691, 123456 / 3 =
	/// 41152 and 123456 bytes.
	/// </summary>
	private static global::System.Object[] CreateLargeBinarySamples()
		=> (CreateBinarySamples(123456));

	/// <summary>
	/// Makes three hashed byte arrays of lengths a / 5, a / 3 and a, using integer division. For
	/// example, a = 30 gives 6, 10 and 30 bytes.
	/// </summary>
	private static global::System.Object[] CreateBinarySamples(global::System.UInt32 a)
		=> ([HashBytes(StringResolver.GetString(1332247706), a / 5), HashBytes(StringResolver.GetString(1332369835), a / 3), HashBytes(StringResolver.GetString(1332369852), a)]);

	/// <summary>
	/// Three cycled strings of 1234, 123 and 123456 characters, shared by every long text type.
	/// </summary>
	private static global::System.Object[] CreateLargeTextSamples()
		=> ([Repeat(StringResolver.GetString(1332247706), (global::System.UInt32)1234), Repeat(StringResolver.GetString(1332369835), (global::System.UInt32)123), Repeat(StringResolver.GetString(1332369852), (global::System.UInt32)123456)]);

	/// <summary>
	/// A mid-range value, DateTime.MinValue and the end of 2999. DateTime2Samples instead reaches
	/// the year 9999.
	/// </summary>
	private static global::System.Object[] CreateDateTimeSamples()
		=> ([new global::System.DateTime(2018, 12, 23, 23, 32, 45), global::System.DateTime.MinValue, new global::System.DateTime(2999, 12, 31, 23, 59, 59)]);

	/// <summary>
	/// String lengths are a / 3, a / 2 and a, using integer division. For example, a = 30 gives 10,
	/// 15 and 30 characters.
	/// </summary>
	private static global::System.Object[] CreateTextSamples(global::System.UInt32 a)
		=> ([Repeat(StringResolver.GetString(1332247706), a / 3), Repeat(StringResolver.GetString(1332369835), a / 2), Repeat(StringResolver.GetString(1332369852), a)]);

	/// <summary>
	/// The first argument is days, so these are 13:24:33, 01:02:03 and 23:24:33.123, all under one
	/// day.
	/// </summary>
	private static global::System.Object[] CreateTimeSpanSamples()
		=> ([new global::System.TimeSpan(0, 13, 24, 33, 0), new global::System.TimeSpan(0, 1, 2, 3, 0), new global::System.TimeSpan(0, 23, 24, 33, 123)]);

	/// <summary>
	/// Int32 arrays of length 3, 2 and 1, so each row has a different element count.
	/// </summary>
	private global::System.Object[]? ArraySamples()
		=> [new global::System.Int32[3] { 1, 2, 3 }, new global::System.Int32[2] { 11, 22 }, new global::System.Int32[1] { 33 }];

	private global::System.Object[]? AssemblyTypeSamples
		=> null;

	private global::System.Object[]? BfileSamples
		=> null;

	/// <summary>
	/// An empty array is the second sample, so one of the three rows stores a zero-length value.
	/// The third is a 100-byte hash cycled from the 16-byte digest.
	/// </summary>
	private global::System.Object[]? BinarySamples()
		=> [new global::System.Byte[5] { 1, 2, 3, 4, 5 }, new global::System.Byte[0], HashBytes(StringResolver.GetString(1332369846), 100)];

	/// <summary>
	/// Boxed as Int32, not Boolean, unlike BooleanSamples.
	/// </summary>
	private global::System.Object[]? BitSamples()
		=> [(global::System.Object)1, (global::System.Object)0, (global::System.Object)1];

	private global::System.Object[]? BlobSamples()
		=> (CreateLargeBinarySamples());

	private global::System.Object[]? BooleanSamples()
		=> [true, false, true];

	private global::System.Object[]? CharSamples()
		=> [StringResolver.GetString(1332249499), StringResolver.GetString(1332371039), StringResolver.GetString(1332371052)];

	private global::System.Object[]? CidrSamples()
		=> [StringResolver.GetString(1332371040), StringResolver.GetString(1332269321), StringResolver.GetString(1332370953)];

	private global::System.Object[]? CitextSamples()
		=> [StringResolver.GetString(1332371004), StringResolver.GetString(1332370995), StringResolver.GetString(1332371139)];

	private global::System.Object[]? CstringSamples()
		=> [StringResolver.GetString(1332371154), StringResolver.GetString(1332371198), StringResolver.GetString(1332371083)];

	private global::System.Object[]? DateTime2Samples()
		=> [new global::System.DateTime(2018, 12, 23, 23, 32, 45), global::System.DateTime.MinValue, new global::System.DateTime(9999, 12, 31, 23, 59, 59)];

	private global::System.Object[]? DateTimeSamples()
		=> (CreateDateTimeSamples());

	private global::System.Object[]? DateSamples()
		=> [new global::System.DateTime(2018, 12, 23), global::System.DateTime.MinValue, new global::System.DateTime(2999, 12, 31)];

	private global::System.Object[]? DecimalSamples()
		=> (CreateFloatingSamples());

	private global::System.Object[]? DoubleSamples()
		=> (CreateFloatingSamples());

	private global::System.Object[]? EnumSamples
		=> null;

	private global::System.Object[] FloatBinPrecisionSamples()
		=> (CreateFloatingSamples());

	private global::System.Object[] FloatSamples()
		=> (CreateFloatingSamples());

	private global::System.Object[]? GeographySamples
		=> null;

	private global::System.Object[]? GeometrySamples
		=> null;

	/// <summary>
	/// The Guid string constructor throws FormatException if a resolved string is not a valid GUID
	/// format.
	/// </summary>
	private global::System.Object[]? GuidSamples()
		=> [new global::System.Guid(StringResolver.GetString(1332371095)), new global::System.Guid(StringResolver.GetString(1332371274)), new global::System.Guid(StringResolver.GetString(1332371325))];

	/// <summary>
	/// Each hierarchy value is parsed from its resolved string every time this property is read.
	/// </summary>
	private global::System.Object[]? HierarchyIdSamples()
		=> [global::Microsoft.SqlServer.Types.SqlHierarchyId.Parse(StringResolver.GetString(1332371216)), global::Microsoft.SqlServer.Types.SqlHierarchyId.Parse(StringResolver.GetString(1332371238)), global::Microsoft.SqlServer.Types.SqlHierarchyId.Parse(StringResolver.GetString(1332371252))];

	/// <summary>
	/// The unadorned -42 boxes as Int32, while the two limits are boxed as SByte, so one column can
	/// yield values of mixed runtime types.
	/// </summary>
	private global::System.Object[]? I1Samples()
		=> [(global::System.Object)(-42), (global::System.Object)(sbyte)(-128), (global::System.Object)(sbyte)127];

	/// <summary>
	/// As in I1Samples, the first value boxes as Int32 while the two limits box as Int16.
	/// </summary>
	private global::System.Object[]? I2Samples()
		=> [(global::System.Object)(-10922), (global::System.Object)short.MinValue, (global::System.Object)(short)32767];

	private global::System.Object[]? I3Samples()
		=> [(global::System.Object)(-12), (global::System.Object)(-23), (global::System.Object)20];

	private global::System.Object[]? I4Samples()
		=> [(global::System.Object)(-715827882), (global::System.Object)int.MinValue, (global::System.Object)int.MaxValue];

	private global::System.Object[]? I8Samples()
		=> [(global::System.Object)(-3074457345618258602L), (global::System.Object)long.MinValue, (global::System.Object)long.MaxValue];

	private global::System.Object[]? ImageSamples()
		=> (CreateLargeBinarySamples());

	private global::System.Object[]? InetSamples()
		=> [StringResolver.GetString(1332371040), StringResolver.GetString(1332269321), StringResolver.GetString(1332370953)];

	private global::System.Object[]? IntervalDaySecondSamples
		=> null;

	private global::System.Object[]? IntervalSamples
		=> null;

	private global::System.Object[]? IntervalYearMonthSamples
		=> null;

	private global::System.Object[]? JsonbSamples
		=> null;

	private global::System.Object[]? JsonSamples
		=> null;

	private global::System.Object[]? HstoreSamples
		=> null;

	private object[]? LongOraSamples()
		=> (CreateLargeTextSamples());

	private global::System.Object[]? LongRawSamples()
		=> (CreateLargeBinarySamples());

	private global::System.Object[]? LongBlobSamples()
		=> (CreateLargeBinarySamples());

	private object[]? LongTextSamples()
		=> (CreateLargeTextSamples());

	private object[]? MacAddrSamples()
		=> [StringResolver.GetString(1332371402), StringResolver.GetString(1332371410), StringResolver.GetString(1332371450)];

	private global::System.Object[]? MediumBlobSamples()
		=> (CreateLargeBinarySamples());

	private object[]? MediumTextSamples()
		=> (CreateLargeTextSamples());

	private global::System.Object[]? MoneySamples()
		=> (CreateFloatingSamples());

	private global::System.Object[]? NCharSamples()
		=> (CreateTextSamples(30));

	private object[]? NTextSamples()
		=> (CreateLargeTextSamples());

	private global::System.Object[]? NVarCharMaxSamples()
		=> (CreateLargeTextSamples());

	private global::System.Object[]? NVarCharSamples()
		=> (CreateTextSamples(30));

	private object[]? OidSamples
		=> null;

	private global::System.Object[]? RawSamples()
		=> (CreateBinarySamples(30));

	private object[]? RowIdSamples
		=> null;

	private object[]? SetSamples
		=> null;

	private object[]? SmallDateTimeSamples()
		=> (CreateDateTimeSamples());

	private global::System.Object[]? SmallMoneySamples()
		=> (CreateFloatingSamples());

	private object[]? SqlVariantSamples
		=> null;

	private object[]? TableSamples
		=> null;

	private object[]? TextSamples()
		=> (CreateLargeTextSamples());

	private global::System.Object[]? TimeSpanSamples()
		=> (CreateTimeSpanSamples());

	private object[]? TimestampBinSamples
		=> null;

	private global::System.Object[]? TimestampWithTzSamples()
		=> (CreateDateTimeSamples());

	private global::System.Object[]? TimestampSamples()
		=> (CreateDateTimeSamples());

	private global::System.Object[]? TimeSamples()
		=> (CreateTimeSpanSamples());

	/// <summary>
	/// Lengths are 200, 123 and 255 bytes, all within 255.
	/// </summary>
	private global::System.Object[]? TinyBlobSamples()
		=> [HashBytes(StringResolver.GetString(1332247706), 200), HashBytes(StringResolver.GetString(1332369835), 123), HashBytes(StringResolver.GetString(1332369852), 255)];

	/// <summary>
	/// Lengths are 200, 123 and 255 characters, all within 255.
	/// </summary>
	private global::System.Object[]? TinyTextSamples()
		=> [Repeat(StringResolver.GetString(1332371334), 200), Repeat(StringResolver.GetString(1332371352), 123), Repeat(StringResolver.GetString(1332369852), 255)];

	/// <summary>
	/// The literal 85 boxes as Int32, while 0 and the maximum box as Byte.
	/// </summary>
	private global::System.Object[]? UI1Samples()
		=> [(global::System.Object)85, (global::System.Object)(byte)0, (global::System.Object)byte.MaxValue];

	/// <summary>
	/// 21845 boxes as Int32, while 0 and the maximum box as UInt16.
	/// </summary>
	private global::System.Object[]? UI2Samples()
		=> [(global::System.Object)21845, (global::System.Object)(ushort)0, (global::System.Object)ushort.MaxValue];

	private global::System.Object[]? UI3Samples()
		=> [(global::System.Object)8, (global::System.Object)0, (global::System.Object)21];

	private global::System.Object[]? UI4Samples()
		=> [(global::System.Object)(uint)1431655765, (global::System.Object)(uint)0, (global::System.Object)uint.MaxValue];

	private global::System.Object[]? UI8Samples()
		=> [(global::System.Object)(ulong)6148914691236517205L, (global::System.Object)(ulong)0, (global::System.Object)ulong.MaxValue];

	private object[]? URowIdSamples
		=> null;

	private global::System.Object[]? VarBinaryMaxSamples()
		=> (CreateLargeBinarySamples());

	private global::System.Object[]? VarBinarySamples()
		=> (CreateBinarySamples(30));

	private global::System.Object[]? VarCharMaxSamples()
		=> (CreateLargeTextSamples());

	private global::System.Object[]? VarCharSamples()
		=> (CreateTextSamples(30));

	private object[]? XmlSamples
		=> null;

	/// <summary>
	/// Year values are plain boxed Int32s, not dates.
	/// </summary>
	private global::System.Object[]? YearSamples()
		=> [2018, 12, 2123];

	/// <summary>
	/// Picks the entry for the current row from the column type's sample array. A type whose sample
	/// property returns null throws NullReferenceException here, because the null-forgiving
	/// operator adds no check.
	/// </summary>
	private global::System.Object? GetSampleValue(global::Meta.ColumnDataType a)
		=> (GetSamples(a.ColumnType)![rowIndex]);
}

#pragma warning restore
