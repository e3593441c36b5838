/*
 * Converts each source value into the runtime form a target column expects, one column at a time,
 * using a per-column array of type and default information built once in the constructor.
 * Transform looks the column up by index and replaces null and non-finite floating values with
 * that column's default. When both intermediate flags are set it may shorten text or binary values
 * and return them at once; otherwise it runs the target database's prepare hook, converts by
 * target column type and ends with the target's finalize hook. Source and target columns are
 * paired by position, and truncation reports through an optional warning callback.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Text;
using System.Text.Json;
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Loader;
using Microsoft.SqlServer.Types;
using Util.Extensions;
using Util;

namespace MetaAdapter.Base.Readers
{
    /// <summary>
    /// Transforms values from source database types to target database types.
    /// Handles the logic for converting complex types like DateTimeOffset to their appropriate
    /// representations based on column type and target database.
    /// </summary>
    public sealed class ValueTransformer
    {
        #region Column Class

        /// <summary>
        /// Holds cached type conversion information for a single column
        /// to avoid repeated property access during transformation.
        /// Type info is cached from source/target columns during initialization.
        /// </summary>
        internal struct TransformColumn
        {
            /// <summary>
            /// A snapshot of the source column's type, precision and storage size, taken once so
            /// the per-value path reads plain fields instead of walking the column metadata.
            /// </summary>
            public ColumnType SourceType;
            public int? SourcePrecision;
            public int? ByteSize;
            public bool IsMultiByte;
            public ColumnType TargetType;
            public int TargetPrecision;
            /// <summary>
            /// Copied from the target column's NotNull flag; it picks which kind of DefaultValue is
            /// stored and is passed on to the finalize hook.
            /// </summary>
            public bool IsNotNull;
            /// <summary>
            /// Precomputed convert-to-not-null value
            /// </summary>
            public object DefaultValue;
        }

        /// <summary>
        /// Indexed by the same zero-based column index as _sourceColumns and _targetColumns;
        /// Transform takes an element by ref, so the struct is read in place rather than copied on
        /// every value.
        /// </summary>
        private readonly TransformColumn[] _columns;
        private readonly LoaderColumnInfo[] _sourceColumns;
        private readonly LoaderColumnInfo[] _targetColumns;
        /// <summary>
        /// Read from the target database once at construction; it decides Access-style null values
        /// and whether HIERARCHYID values are passed through unchanged.
        /// </summary>
        private readonly EngineType _targetEngineType;
        /// <summary>
        /// If non-null, uses this engine type for detecting that the intermediate DB requires truncation.
        /// When <see cref="ShouldTruncate"/> == true and values are too long, a warning is recorded.
        /// </summary>
        private readonly EngineType? _engineTypeIntermediate;
        /// <summary>
        /// Optional; when it is null, truncation still happens but no warning is raised.
        /// </summary>
        private readonly Action<string, string> _warningCallback;
        /// <summary>
        /// Bound to the target database's instance methods, so later calls go straight to that
        /// object's implementation.
        /// </summary>
        private readonly Func<object, ColumnType, object> _prepareTarget;
        private readonly Func<object, ColumnType, bool, int?, object> _finalizeTarget;
        /// <summary>
        /// True when the bound method is the one declared on Database itself, meaning the target's
        /// class does not override it; Transform then skips the delegate call entirely on the hot
        /// path.
        /// </summary>
        private readonly bool _skipPrepareTarget;
        private readonly bool _skipFinalizeTarget;

        #endregion


        #region Constructor

        /// <inheritdoc cref="ValueTransformer" />
        /// <param name="sourceColumns">
        /// Source column information, in the same order as <paramref name="targetColumns"/>.
        /// </param>
        /// <param name="targetColumns">
        /// Target column information, in the same order as <paramref name="sourceColumns"/>.
        /// </param>
        /// <param name="targetDb">The target database being loaded to. The engine and table must exist before loading</param>
        /// <param name="warningCallback">
        /// If provided, allows the transformation to record warnings when necessary - see <see cref="EvidenceRecord"/>.
        /// </param>
        /// <param name="engineTypeIntermediate">Engine type used for warning detection; see
        /// <see cref="_engineTypeIntermediate"/> for more.
        /// </param>
        public ValueTransformer(
            LoaderColumnInfo[] sourceColumns,
            LoaderColumnInfo[] targetColumns,
            IDatabase targetDb,
            Action<string, string> warningCallback = null,
            EngineType? engineTypeIntermediate = null)
        {
            // The three arguments are checked before any field is set, so a failed construction
            // leaves nothing half-built.
            ArgumentNullException.ThrowIfNull(sourceColumns, nameof(sourceColumns));
            ArgumentNullException.ThrowIfNull(targetColumns, nameof(targetColumns));
            ArgumentNullException.ThrowIfNull(targetDb, nameof(targetDb));

            // Columns are matched only by position, so unequal lengths would make an index valid
            // on one side and out of range on the other.
            if (sourceColumns.Length != targetColumns.Length)
            {
                throw new ArgumentException(
                    $"{nameof(sourceColumns)} and {nameof(targetColumns)} must have the same length",
                    nameof(targetColumns));
            }

            _sourceColumns = sourceColumns;
            _targetColumns = targetColumns;
            _targetEngineType = targetDb.Engine.Type;
            _engineTypeIntermediate = engineTypeIntermediate;
            _warningCallback = warningCallback;

            // Precompute not-null values
            var convertToNull = _targetEngineType == EngineType.Access ? (object)DBNull.Value : null;
            // Nullable target columns store the engine's null (DBNull.Value for Access, otherwise
            // a plain null) as their default, so Transform can return DefaultValue for any missing
            // value without a further engine check.
            _columns = BuildColumnInfos(
                sourceColumns,
                targetColumns,
                _targetEngineType,
                convertToNull);

            // Both hooks are taken from the target database before the skip flags, because those
            // flags inspect the bound delegates' declaring types.
            _prepareTarget = targetDb.GetValueTargetPrepare;
            _finalizeTarget = targetDb.GetValueTarget;
            _skipPrepareTarget = _prepareTarget.Method.DeclaringType == typeof(Database);
            _skipFinalizeTarget = _finalizeTarget.Method.DeclaringType == typeof(Database);
        }

        /// <summary>
        /// Builds one TransformColumn per position, reading source type details from
        /// sourceColumns[i] and target type, precision and nullability from targetColumns[i];
        /// nullValue is used only for columns that allow null.
        /// </summary>
        private static TransformColumn[] BuildColumnInfos(
            LoaderColumnInfo[] sourceColumns,
            LoaderColumnInfo[] targetColumns,
            EngineType targetEngineType,
            object nullValue)
        {
            var columns = new TransformColumn[sourceColumns.Length];

            for (int i = 0; i < sourceColumns.Length; i++)
            {
                var sourceType = sourceColumns[i].DataType;
                var targetType = targetColumns[i].DataType;

                // For a NOT NULL target, DefaultValue is the engine-specific result of
                // DefaultNotNullExpression, so a missing value in such a column still gets a value
                // instead of null.
                columns[i] = new TransformColumn
                {
                    SourceType = sourceType.Type,
                    SourcePrecision = sourceType.Precision,
                    ByteSize = ObjectByteSize(sourceType),
                    IsMultiByte = sourceType.Type.IsTextMultiByte(),

                    TargetType = targetType.Type,
                    TargetPrecision = targetType.Precision,

                    IsNotNull = targetColumns[i].NotNull,
                    DefaultValue = targetColumns[i].NotNull switch
                    {
                        true => targetType.DefaultNotNullExpression(targetEngineType),
                        false => nullValue
                    }
                };
            }

            return columns;
        }

        #endregion


        #region Transformation Flags

        /// <summary>
        /// Indicates whether the target database is an intermediate database.
        /// When true, enables intermediate-specific transformations such as truncation.
        /// </summary>
        public bool IsIntermediateDb { get; set; }

        /// <summary>
        /// Indicates whether string values should be truncated when they exceed the target column's max length.
        /// Only applies to scenarios where <see cref="IsIntermediateDb"/> is true
        /// </summary>
        public bool ShouldTruncate { get; set; }

        #endregion

        /// <summary>
        /// Exposes the precomputed column transformations.
        /// Used internally for caching and rebuilding.
        /// </summary>
        internal TransformColumn[] Columns => _columns;

        /// <summary>
        /// Gets the number of columns.
        /// </summary>
        public int ColumnCount => _columns.Length;

        /// <summary>
        /// Gets the source column information.
        /// </summary>
        public IReadOnlyList<LoaderColumnInfo> SourceColumns => _sourceColumns;

        /// <summary>
        /// Gets the target column information.
        /// </summary>
        public IReadOnlyList<LoaderColumnInfo> TargetColumns => _targetColumns;

        /// <summary>
        /// Transforms a source value to its target database representation.
        /// </summary>
        /// <param name="columnIndex">Zero-based index of the column.</param>
        /// <param name="value">The source value to transform.</param>
        /// <returns>The transformed value ready for the target database.</returns>
        [System.Runtime.CompilerServices.MethodImpl(
            System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        public object Transform(int columnIndex, object value)
        {
            // An index outside the column count throws IndexOutOfRangeException here, before the
            // value is looked at.
            ref var col = ref _columns[columnIndex];

            // NaN and positive or negative infinity are handled like database null. For example,
            // double.NaN bound for a NOT NULL int column yields that column's precomputed default
            // rather than a conversion error.
            if (value.IsDbNull() || value is double doubleValue && !double.IsFinite(doubleValue) || value is float floatValue && !float.IsFinite(floatValue))
                return col.DefaultValue;

            var val = value;

            // Both flags must be true. When IntermediateTruncation returns true, the value goes
            // back as it is, without the prepare hook, the type switch or the finalize hook.
            if (IsIntermediateDb && ShouldTruncate)
            {
                // The full target column is read here, not the cached struct, because truncation
                // needs its data type object and its name for the warning.
                var targetCol = _targetColumns[columnIndex];
                if (IntermediateTruncation(targetCol.DataType, targetCol.Name, ref val))
                    return val;
            }

            ColumnType targetDataType = col.TargetType;

            // The prepare hook runs before the switch, so any value it returns is what the type
            // conversions below see.
            if (!_skipPrepareTarget)
                val = _prepareTarget(val, targetDataType);

            // Note: Having to convert a lot of ADO.NET values - will do here as best-effort
            switch (targetDataType)
            {
                // A string that ToBoolNullable maps to a boolean becomes 1 or 0; any other value
                // goes through Convert with the invariant culture and throws on overflow or on
                // text that is not a number.
                case ColumnType.I1:
                    if (val is sbyte) break;
                    val = val is string str && str.ToBoolNullable() is { } boolValSbyte
                        ? (sbyte)(boolValSbyte ? 1 : 0)
                        : Convert.ToSByte(val, CultureInfo.InvariantCulture);
                    break;

                case ColumnType.UI1:
                    if (val is byte) break;
                    val = val is string str2 && str2.ToBoolNullable() is { } boolValByte
                        ? (byte)(boolValByte ? 1 : 0)
                        : Convert.ToByte(val, CultureInfo.InvariantCulture);
                    break;

                // Values of other types are converted with the invariant culture, so "1.5"-style
                // text is read with a dot separator whatever the thread culture, and out-of-range
                // values throw OverflowException.
                case ColumnType.I2:
                    if (val is short) break;
                    val = Convert.ToInt16(val, CultureInfo.InvariantCulture);
                    break;

                case ColumnType.UI2:
                    if (val is ushort) break;
                    val = Convert.ToUInt16(val, CultureInfo.InvariantCulture);
                    break;

                case ColumnType.I4:
                    if (val is int) break;
                    val = Convert.ToInt32(val, CultureInfo.InvariantCulture);
                    break;

                case ColumnType.UI4:
                    if (val is uint) break;
                    val = Convert.ToUInt32(val, CultureInfo.InvariantCulture);
                    break;

                // An interval stored into a 64-bit integer column is written as its tick count:
                // 1.5 seconds becomes 15,000,000 ticks.
                case ColumnType.I8:
                    if (val is long) break;
                    val = val is TimeSpan tsi8
                        ? tsi8.Ticks
                        : Convert.ToInt64(val, CultureInfo.InvariantCulture);
                    break;

                // Both branches yield a boxed ulong; a negative TimeSpan throws OverflowException,
                // as other negative values do.
                case ColumnType.UI8:
                    if (val is ulong) break;
                    val = val is TimeSpan tsu8
                        ? Convert.ToUInt64(tsu8.Ticks)
                        : Convert.ToUInt64(val, CultureInfo.InvariantCulture);
                    break;

                // Every branch ends in Normalize, so the same decimal value leaves in one form
                // whatever its source type.
                case ColumnType.DECIMAL:
                    val = val switch
                    {
                        decimal decVal => decVal.Normalize(),
                        double dblVal => DoubleToDecimalExact(dblVal).Normalize(),
                        float fltVal => FloatToDecimalExact(fltVal).Normalize(),
                        _ => Convert.ToDecimal(val, CultureInfo.InvariantCulture).Normalize()
                    };
                    // The double is first written as a round-trip ("R") string and that text is
                    // parsed, so 0.1 becomes 0.1m from its shortest decimal form rather than from
                    // the binary expansion of the double.
                    decimal DoubleToDecimalExact(double d) =>
                        decimal.Parse(d.ToString("R", CultureInfo.InvariantCulture),
                            NumberStyles.Float, CultureInfo.InvariantCulture);

                    decimal FloatToDecimalExact(float f) =>
                        decimal.Parse(f.ToString("R", CultureInfo.InvariantCulture),
                            NumberStyles.Float, CultureInfo.InvariantCulture);

                    break;

                // Both float and double pass through untouched here; a TimeSpan becomes total
                // seconds, so 90 minutes becomes 5400.0.
                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                    if (val is double or float) break;
                    val = val is TimeSpan tsfloat
                        ? tsfloat.TotalSeconds
                        : Convert.ToDouble(val, CultureInfo.InvariantCulture);
                    break;

                // Unlike the FLOAT case, a float is not let through and is widened to double by
                // Convert.
                case ColumnType.DOUBLE:
                    if (val is double) break;
                    val = val is TimeSpan tsDbl
                        ? tsDbl.TotalSeconds
                        : Convert.ToDouble(val, CultureInfo.InvariantCulture);
                    break;

                // A decimal is taken as seconds: 1.5m times 10,000,000 ticks per second gives
                // 15,000,000 ticks, which is 1.5 seconds, and decimal.ToInt64 drops any fraction
                // of a tick.
                case ColumnType.INTERVAL:
                    if (val is TimeSpan) break;
                    // Strings are read by TimeSpan.Parse with the invariant culture, such as
                    // "01:30:00"; integers and other numbers are read as seconds, so 90 becomes
                    // 00:01:30.
                    val = val switch
                    {
                        decimal dec => TimeSpan.FromTicks(decimal.ToInt64(dec * TimeSpan.TicksPerSecond)),
                        string s => TimeSpan.Parse(s, CultureInfo.InvariantCulture),
                        // Default conversion type for other DbTypes (like Int32 and Int64)
                        _ => TimeSpan.FromSeconds(Convert.ToDouble(val, CultureInfo.InvariantCulture))
                    };
                    break;

                // Only the time of day is kept, and any date part is dropped.
                case ColumnType.TIME or ColumnType.TIMESPAN:
                    if (val is TimeSpan) break;

                    if (val is TimeOnly time)
                    {
                        val = time.ToTimeSpan();
                        break;
                    }

                    // A DateTimeOffset is moved to UTC first, so 10:00 at offset +02:00 gives a
                    // time of 08:00. A DateOnly gives midnight, which is a zero span.
                    var date = val switch {
                        DateTime dt        => dt,
                        DateTimeOffset dto => dto.UtcDateTime,
                        DateOnly d         => d.ToDateTime(TimeOnly.MinValue),
                        string dtStr       => dtStr.ParseDbDateTime(),
                        _                  => Convert.ToDateTime(val),
                    }; ;

                    // The sum rebuilds the time of day from its parts in 100-nanosecond ticks. For
                    // 13:45:30.250 it is 468,000,000,000 + 27,000,000,000 + 300,000,000 +
                    // 2,500,000 = 495,302,500,000 ticks. Nanosecond is a multiple of 100 between 0
                    // and 900, so dividing it by 100 adds 0 to 9 ticks.
                    val = new TimeSpan(
                        (date.Hour * 36000000000L)        + // 3600000000 * 10
                        (date.Minute * 600000000L)        + // 60000000 * 10
                        (date.Second * 10000000L)         + // 1000000 * 10
                        (date.Millisecond * 10000L)       + // 1000 * 10
                        (date.Microsecond * 10L)          + // 1 * 10
                        (date.Nanosecond / 100L)            // (1 / 100)
                    );
                    break;

                // An existing DateTime passes through with its Kind unchanged, while one built
                // from a DateTimeOffset or a TimeSpan is marked Utc.
                case ColumnType.DATE:
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.SMALLDATETIME_mssql:
                    if (val is DateTime) break;

                    // A TimeOnly or TimeSpan is placed on DateTime.MinValue, the first day of year
                    // 1, so only its time of day carries meaning.
                    var result = val switch {
                        DateTimeOffset dto    => dto.UtcDateTime,
                        DateOnly d            => d.ToDateTime(TimeOnly.MinValue),
                        TimeOnly t            => DateTime.MinValue + t.ToTimeSpan(),
                        string dtStr          => dtStr.ParseDbDateTime(),
                        TimeSpan ts           => DateTime.SpecifyKind(DateTime.MinValue + ts, DateTimeKind.Utc),
                        _                     => Convert.ToDateTime(val),
                    };
                    val = !col.IsNotNull && result.Year == 0
                        ? null
                        : result;
                    break;

                // A plain DateTime is accepted as it is, without being turned into a
                // DateTimeOffset.
                case ColumnType.TIMESTAMP_WITH_TZ:
                    if (val is DateTimeOffset or DateTime) break;

                    // With AssumeUniversal, a string that has no offset is read as UTC, while a
                    // string that states an offset keeps it.
                    if (val is string str4 &&
                        DateTimeOffset.TryParse(str4, CultureInfo.InvariantCulture,
                            DateTimeStyles.AssumeUniversal, out var parsedDto))
                    {
                        val = parsedDto;
                        break;
                    }
                    
                    // Strings that DateTimeOffset.TryParse rejects get a second try through
                    // ParseDbDateTime, and the result is stored as a DateTime.
                    var res = val switch {
                        string dtStr       => dtStr.ParseDbDateTime(),
                        DateOnly dOnly     => dOnly.ToDateTime(TimeOnly.MinValue),
                        TimeOnly tOnly     => DateTime.MinValue + tOnly.ToTimeSpan(),
                        TimeSpan tSpan     => DateTime.SpecifyKind(DateTime.MinValue + tSpan, DateTimeKind.Utc),
                        _                  => Convert.ToDateTime(val),
                    };
                    val = !col.IsNotNull && res.Year == 0
                        ? null
                        : res;
                    break;

                // The listed text types share one conversion; the MAX, MEDIUMTEXT and LONGTEXT
                // sizes make no difference here.
                case ColumnType.CHAR:
                case ColumnType.VARCHAR:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NCHAR:
                case ColumnType.NVARCHAR:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql: // 16MB blob
                case ColumnType.LONGTEXT_mysql: // 4GB blob
                case ColumnType.NTEXT:
                case ColumnType.CITEXT:
                    if (val is string) break;
                    // Raw bytes are always decoded as UTF-8; bytes that are not valid UTF-8 become
                    // replacement characters rather than an error.
                    if (val is byte[] bytesText)
                    {
                        val = Encoding.UTF8.GetString(bytesText);
                        break;
                    }
                    // The "o" round-trip format keeps the offset (Z for a UTC DateTime) and the
                    // seconds with their fraction, which the general Convert.ToString below would
                    // render in the current culture's format (a TimeOnly without its seconds).
                    if (val is DateTimeOffset or DateTime { Kind: DateTimeKind.Utc } or TimeOnly)
                    {
                        val = ((IFormattable)val).ToString("o", CultureInfo.InvariantCulture);
                        break;
                    }

                    // A value from an ARRAY source column, or any dictionary, is serialized to
                    // JSON. Everything else uses Convert.ToString, which formats numbers and dates
                    // with the current culture, not the invariant one.
                    val = col.SourceType == ColumnType.ARRAY || val is IDictionary
                        ? val.ToJson()
                        : Convert.ToString(val);
                    break;

                // The conversion depends on TargetPrecision as well as on the column type.
                case ColumnType.BINARY:
                case ColumnType.RAW_ora:
                    // Only a 16-byte target column treats a string as GUID text; new Guid then
                    // throws FormatException when the text is not a GUID.
                    var val1 = col.TargetPrecision == 16
                        ? val as string
                        : null;

                    byte fixedSize = targetDataType == ColumnType.BINARY
                        ? (byte)16
                        : (byte)18;

                    // A parsed string GUID becomes its 16-byte array for both BINARY and RAW_ora
                    // targets.
                    if (val1 is not null)
                    {
                        val = new Guid(val1).ToByteArray();
                        break;
                    }

                    // For BINARY, a Guid value becomes the bytes of Guid.ToByteArray, which store
                    // the first three fields little-endian; a byte array and any other value pass
                    // through as they are.
                    switch (fixedSize)
                    {
                        case 16:
                            if (val is byte[] || val is not Guid guid) break;
                            val = guid.ToByteArray();
                            break;

                        case 18:
                            break;
                    }

                    break;

                // Any value ToBoolNullable cannot map falls back to the column default, which for
                // a nullable column is the engine's null.
                case ColumnType.BOOLEAN:
                    if (val is not bool)
                    {
                        var boolValue = val.ToBoolNullable();
                        val = boolValue != null ? boolValue.Value : col.DefaultValue;
                    }
                    break;

                // new Guid throws when given a byte array that is not exactly 16 bytes or a string
                // that is not GUID text.
                case ColumnType.GUID:
                    if (val is Guid) break;
                    switch (val)
                    {
                        // Bytes from an Oracle RAW source are read with AsGuidNaturalOrder, while
                        // all other byte arrays use the Guid constructor's own byte layout.
                        case byte[] guidBytes when col.SourceType == ColumnType.RAW_ora:
                            val = guidBytes.AsGuidNaturalOrder(); break;
                        case byte[] guidBytes:
                            val = new Guid(guidBytes); break;
                        case string guidString:
                            val = new Guid(guidString); break;
                        // Any other type is turned into text and parsed as a GUID; the column
                        // default is used only when Convert.ToString returns null.
                        default:
                            var guidStr = Convert.ToString(val);
                            val = guidStr is not null
                                ? new Guid(guidStr)
                                : col.DefaultValue;
                            break;
                    }
                    break;

                // A SQL Server target receives the value unchanged whatever its type; other
                // engines get any non-hierarchy value rendered as text and parsed with
                // SqlHierarchyId.Parse.
                case ColumnType.HIERARCHYID:
                    if (val is SqlHierarchyId ||
                        _targetEngineType == EngineType.SQLServer) break;

                    var valStr = Convert.ToString(val);
                    val = SqlHierarchyId.Parse(valStr);
                    break;
            }

            // The finalize hook sees the converted value together with the target type and
            // nullability, and its result is returned as is; the last argument is always passed as
            // null here.
            if (!_skipFinalizeTarget)
                return _finalizeTarget(val, targetDataType, col.IsNotNull, null);

            return val;
        }

        #region Truncation

        /// <summary>
        /// Returns true when the value has been settled and Transform should return it at once;
        /// false lets normal conversion continue.
        /// </summary>
        private bool IntermediateTruncation(
            SimpleDataType targetDataType,
            string targetColumnName,
            ref object data)
        {
            // Transform has already replaced database nulls, so this guard only matters for other
            // callers.
            if (data is null) return false;

            // A set EventualFinalType takes precedence over the column's declared type, so the
            // limits below follow the type the value will finally end up in.
            var dataType = targetDataType is not null && targetDataType.EventualFinalType != default
                ? targetDataType.EventualFinalType
                : targetDataType.Type;

            // Large-object types are never shortened here and always go through normal conversion.
            if (dataType.IsLargeObject()) return false;

            // Text types take priority over binary types, and any other type returns false.
            return dataType switch
            {
                _ when dataType.IsText()         => HandleTextTruncation(ref data, dataType, targetColumnName),
                _ when dataType.IsBinaryOrBlob() => HandleBinaryTruncation(ref data, dataType, targetColumnName),
                _                                => false,
            };
        }

        /// <summary>
        /// Limits are in characters, chosen by _engineTypeIntermediate. For example, a
        /// 5,000-character value for a multi-byte text column on Synapse is shortened to 4,000 and
        /// a warning is raised.
        /// </summary>
        private bool HandleTextTruncation(
            ref object data,
            ColumnType dataType,
            string targetColumnName)
        {
            // When no intermediate engine is set, or it is one not listed, the limit is
            // int.MaxValue, so nothing is shortened.
            var max = _engineTypeIntermediate switch
            {
                EngineType.Snowflake        => 16777216,
                EngineType.Synapse          => dataType.IsTextMultiByte()
                                                 ? 4000
                                                 : 8000,
                EngineType.SynapseServerless => dataType.IsTextMultiByte()
                                                 ? 4000
                                                 : 8000,
                EngineType.FabricWarehouse  => 8000,
                _                           => int.MaxValue,
            };

            // Any value is turned into text here, so a number bound for a text column still comes
            // back as a string.
            var str = Convert.ToString(data);
            // Length counts UTF-16 characters, not bytes.
            if (str?.Length > max)
            {
                AddWarningDuringTruncation(IntermediateTruncationDataTypes.Text, targetColumnName);
                data = str.StrLeft(max);
                return true;
            }

            // Returns true even when nothing was cut, so within limits the string is still
            // returned as is and skips the target hooks.
            data = str;
            return true;
        }

        /// <summary>
        /// The limits below are in bytes and depend on the intermediate engine only, not on the
        /// column type.
        /// </summary>
        private bool HandleBinaryTruncation(
            ref object data,
            ColumnType dataType,
            string targetColumnName)
        {
            // Non-byte values return false and go on to normal type conversion.
            if (data is not byte[] bytes) return false;

            var max = _engineTypeIntermediate switch
            {
                EngineType.Snowflake         => 8388608,
                EngineType.Synapse           => 8000,
                EngineType.SynapseServerless => 8000,
                EngineType.FabricWarehouse   => 8000,
                _                            => int.MaxValue,
            };

            // A 10,000-byte value on Synapse keeps its first 8,000 bytes in a new array; the
            // caller's array itself is never changed.
            if (bytes.Length > max)
            {
                AddWarningDuringTruncation(IntermediateTruncationDataTypes.Binary, targetColumnName);
                var truncated = new byte[max];
                Array.Copy(bytes, truncated, max);
                data = truncated;
                return true;
            }

            data = bytes;
            return true;
        }

        /// <summary>
        /// Builds the warning text and passes it to the callback with null as the second argument;
        /// it does nothing when no callback was given.
        /// </summary>
        private void AddWarningDuringTruncation(string dataType, string columnName)
        {
            // dataType is one of the IntermediateTruncationDataTypes labels, so the message names
            // the kind of data and the target column that was cut.
            var evidence = dataType + " Truncation - becomes null during migration in column " +
                           columnName + " (From BelteniaType.MAX to column width of intermediate DB - see https://beltenia.org/docs/connecting-to-a-database/migrating/ " +
                           "for details).";
            _warningCallback?.Invoke(evidence, null);
        }

        /// <summary>
        /// Computes the byte size for a given column type
        /// </summary>
        /// <param name="type">The type to compute the byte size for</param>
        private static int? ObjectByteSize(SimpleDataType type) => type.Type switch
        {
            ColumnType.BIT                 => 1,
            ColumnType.BOOLEAN             => 1,
            ColumnType.UI1                 => 1,
            ColumnType.I1                  => 1,
            ColumnType.I2                  => 2,
            ColumnType.UI2                 => 2,
            ColumnType.I3                  => 3,
            ColumnType.UI3                 => 3,
            ColumnType.I4                  => 4,
            ColumnType.UI4                 => 4,
            ColumnType.I8                  => 8,
            ColumnType.UI8                 => 8,
            ColumnType.YEAR                => 2,
            ColumnType.FLOAT               => 4,
            ColumnType.DOUBLE              => 8,
            ColumnType.DECIMAL             => type.Precision switch {
                -1                        => 17,
                <= 9                      => 5,
                <= 19                     => 9,
                <= 28                     => 13,
                _                         => 17
            },
            ColumnType.SMALLMONEY_mssql    => 4,
            ColumnType.MONEY_FRAC2         => 4,
            ColumnType.MONEY_FRAC4         => 8,
            ColumnType.CHAR                => type.Precision,
            ColumnType.NCHAR               => type.Precision * 2,
            ColumnType.GUID                => 16,
            ColumnType.TIME                => type.Scale switch {
                -1                        => 5,
                <= 2                      => 3,
                <= 4                      => 4,
                _                         => 5
            },
            ColumnType.DATE                => 3,
            ColumnType.SMALLDATETIME_mssql => 4,
            ColumnType.DATETIME            => 8,
            ColumnType.DATETIME2_mssql     => type.Scale switch {
                -1                        => 8,
                <= 2                      => 6,
                <= 4                      => 7,
                _                         => 8
            },
            ColumnType.TIMESTAMP           => 5,
            ColumnType.TIMESTAMP_WITH_TZ   => type.Precision switch {
                -1                        => 10,
                <= 2                      => 8,
                <= 4                      => 9,
                _                         => 10
            },
            ColumnType.TIMESTAMP_BIN       => 5,
            ColumnType.BINARY              => type.Precision,
            _                              => null,
        };

        #endregion
    }
}
