/*
 * Stores the generated values for one seeding column in typed arrays, one per storage kind,
 * alongside the column's metadata and generation rules. AllocateForType picks and sizes a buffer
 * from the column type up front. The AddXxx methods append to their own buffer and grow it on
 * demand, while AddValue sorts boxed values into the right buffer by runtime type. All buffers
 * share a single count, and GetBoxed reads back from the first non-null buffer, mapping fallback
 * values for a target engine when one is given. CopyTypedFrom fills this column from another one,
 * and the nested ValuesAccessor offers list-style access built on the same methods.
 */
using Meta.Model;
using System;
using System.Collections.Generic;

namespace Meta.Seeder
{
    /// <summary>
    /// Represents a single column within a seeding table, holding generation rules and temporary generated values.
    /// </summary>
    public partial class SeederTableColumn
    {
        /// <summary>
        /// Empty constructor; callers still have to set DataType and TargetDataType in an object
        /// initializer because both are marked required.
        /// </summary>
        public SeederTableColumn()
        {
        }

        /// <summary>
        /// The name of the column in the source/original table.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The name of the column in the target table.
        /// </summary>
        public string TargetName { get; set; }

        /// <summary>
        /// The original, strongly typed data type of the column from the source database.
        /// </summary>
        public required ColumnDataType DataType { get; set; }

        /// <summary>
        /// The target data type matching the destination database provider.
        /// </summary>
        public required ColumnDataType TargetDataType { get; set; }

        /// <summary>
        /// The precision/max-length of the source column.
        /// </summary>
        public int Precision { get; set; }

        /// <summary>
        /// Specifies if this column represents a Primary Key constraint in the database.
        /// </summary>
        public bool IsPrimaryKey { get; set; }

        /// <summary>
        /// Specifies if this column represents a Unique Key constraint in the database.
        /// </summary>
        public bool IsUniqueKey { get; set; }

        /// <summary>
        /// Specifies if this column serves as a Foreign Key referencing another table.
        /// </summary>
        public bool IsForeignKey { get; set; }

        /// <summary>
        /// Specifies if this column uses an identity/auto-increment sequence.
        /// </summary>
        public bool IsIncrementing { get; set; }

        /// <summary>
        /// Specifies if this column uses an identity/incrementing column.
        /// </summary>
        public bool IsIncrementingSequence { get; set; }
        /// <summary>
        /// Specifies if this column is self-referencing to the same table.
        /// </summary>
        public bool IsSelfReferencing { get; set; }

        /// <summary>
        /// Specifies if this column cannot contain NULL values.
        /// </summary>
        public bool NotNull { get; set; }

        /// <summary>
        /// Specifies if this column is a primary key, incrementing identity column, or self-referencing.
        /// </summary>
        public bool IsKeyOrIncrementing { get; set; }

        /// <summary>
        /// The distribution strategy rules for data generation.
        /// </summary>
        public Meta.Seeder.DataGenerator.Distribution Distribution { get; set; }

        /// <summary>
        /// Reconstructed check constraints to obey
        /// </summary>
        public TableColumnConstraint? CheckConstraint { get; set; }

        /// <summary>
        /// Semantic classification of the column.
        /// </summary>
        public Meta.Seeder.DataGenerator.SemanticKind SemanticKind { get; set; }

        #region Typed Storage Fields
        /// <summary>
        /// One buffer per storage kind; AllocateForType or the first AddXxx call decides which one
        /// becomes non-null, and the others stay null unless another Add method writes to them.
        /// </summary>
        internal int[]? int32Values;
        internal long[]? int64Values;
        internal double[]? doubleValues;
        internal decimal[]? decimalValues;
        internal bool[]? BoolValues;
        internal System.Guid[]? guidValues;
        internal System.DateTime[]? dateTimeValues;
        internal string[]? stringValues;
        internal byte[][]? blobValues;
        internal object[]? objectValues; // Fallback for unknown types
        /// <summary>
        /// Placed in objectValues at a row whose value is null while a value-typed buffer holds the column.
        /// </summary>
        private static readonly object NullSlot = new object();
        /// <summary>
        /// Number of slots filled, shared by every buffer: each Add method writes at this index and
        /// then increments it, so it is the column's row count whichever buffer holds the data.
        /// </summary>
        private int _Count;
        #endregion

        /// <summary>
        /// The number of generated values currently stored.
        /// </summary>
        public int Count => _Count;

        /// <summary>
        /// Pre-allocates backing storage for a known column type and capacity.
        /// Must be called before AddXxx — eliminates all resizing.
        /// </summary>
        public void AllocateForType(ColumnType colType, int capacity)
        {
            // Resetting the count makes the freshly allocated buffer fill from index 0; with
            // capacity 100, a hundred AddXxx calls fit without any Resize.
            _Count = 0;
            // Each case group chooses the buffer that will hold this column's values, and
            // therefore the CLR type that GetBoxed later returns for them.
            switch (colType)
            {
                // BIT and YEAR share the int buffer with the small integer kinds, so they are read
                // back as boxed int.
                case ColumnType.I1:
                case ColumnType.UI1:
                case ColumnType.I2:
                case ColumnType.UI2:
                case ColumnType.I3:
                case ColumnType.UI3:
                case ColumnType.I4:
                case ColumnType.YEAR:
                case ColumnType.BIT:
                    int32Values = new int[capacity];
                    break;
                // UI4 is grouped with the 64-bit kinds rather than with I4, so its values live in
                // the long buffer.
                case ColumnType.I8:
                case ColumnType.UI8:
                case ColumnType.UI4:
                    int64Values = new long[capacity];
                    break;
                case ColumnType.DOUBLE:
                case ColumnType.FLOAT:
                case ColumnType.FLOAT_binprecision:
                    doubleValues = new double[capacity];
                    break;
                case ColumnType.DECIMAL:
                case ColumnType.MONEY_FRAC2:
                case ColumnType.MONEY_FRAC4:
                case ColumnType.SMALLMONEY_mssql:
                    decimalValues = new decimal[capacity];
                    break;
                case ColumnType.BOOLEAN:
                    BoolValues = new bool[capacity];
                    break;
                case ColumnType.GUID:
                    guidValues = new System.Guid[capacity];
                    break;
                case ColumnType.DATE:
                case ColumnType.DATETIME:
                case ColumnType.DATETIME2_mssql:
                case ColumnType.TIMESTAMP:
                case ColumnType.TIMESTAMP_WITH_TZ:
                case ColumnType.SMALLDATETIME_mssql:
                    dateTimeValues = new System.DateTime[capacity];
                    break;
                case ColumnType.CHAR:
                case ColumnType.NCHAR:
                case ColumnType.VARCHAR:
                case ColumnType.VARCHARMAX_mssql:
                case ColumnType.NVARCHAR:
                case ColumnType.NVARCHARMAX_mssql:
                case ColumnType.TEXT:
                case ColumnType.NTEXT:
                case ColumnType.TINYTEXT_mysql:
                case ColumnType.MEDIUMTEXT_mysql:
                case ColumnType.LONGTEXT_mysql:
                case ColumnType.CITEXT:
                case ColumnType.ENUM:
                case ColumnType.SET_mysql:
                case ColumnType.CSTRING:
                    stringValues = new string[capacity];
                    break;
                case ColumnType.VARBIT:
                case ColumnType.BINARY:
                case ColumnType.VARBINARY:
                case ColumnType.VARBINARYMAX_mssql:
                case ColumnType.IMAGE_mssql:
                case ColumnType.BLOB:
                case ColumnType.TINYBLOB_mysql:
                case ColumnType.MEDIUMBLOB_mysql:
                case ColumnType.LONGBLOB_mysql:
                case ColumnType.RAW_ora:
                case ColumnType.LONG_RAW_ora:
                case ColumnType.BFILE_ora:
                // TIMESTAMP_BIN is stored as byte arrays, unlike the other timestamp kinds, which
                // go to the DateTime buffer.
                case ColumnType.TIMESTAMP_BIN:
                    blobValues = new byte[capacity][];
                    break;
                // Any column type not listed lands in the object bucket, the only buffer that
                // GetBoxed passes through ValueMapper when an engine is given.
                default:
                    objectValues = new object[capacity];
                    break;
            }
        }

        /// <summary>
        /// The first call allocates 16 slots; after that the buffer doubles whenever the count
        /// reaches its length, so the 17th value (count 16) grows it to 32 and the 33rd grows it to
        /// 64. The other AddXxx methods follow the same pattern for their own buffer.
        /// </summary>
        public void AddInt32(int v)
        {
            if (int32Values is null) int32Values = new int[16];
            else if (_Count >= int32Values.Length) Resize(ref int32Values);
            int32Values[_Count++] = v;
        }

        public void AddInt64(long v)
        {
            if (int64Values is null) int64Values = new long[16];
            else if (_Count >= int64Values.Length) Resize(ref int64Values);
            int64Values[_Count++] = v;
        }

        public void AddDouble(double v)
        {
            if (doubleValues is null) doubleValues = new double[16];
            else if (_Count >= doubleValues.Length) Resize(ref doubleValues);
            doubleValues[_Count++] = v;
        }

        public void AddDecimal(decimal v)
        {
            if (decimalValues is null) decimalValues = new decimal[16];
            else if (_Count >= decimalValues.Length) Resize(ref decimalValues);
            decimalValues[_Count++] = v;
        }

        public void AddBool(bool v)
        {
            if (BoolValues is null) BoolValues = new bool[16];
            else if (_Count >= BoolValues.Length) Resize(ref BoolValues);
            BoolValues[_Count++] = v;
        }

        public void AddGuid(System.Guid v)
        {
            if (guidValues is null) guidValues = new System.Guid[16];
            else if (_Count >= guidValues.Length) Resize(ref guidValues);
            guidValues[_Count++] = v;
        }

        public void AddDateTime(System.DateTime v)
        {
            if (dateTimeValues is null) dateTimeValues = new System.DateTime[16];
            else if (_Count >= dateTimeValues.Length) Resize(ref dateTimeValues);
            dateTimeValues[_Count++] = v;
        }

        public void AddString(string v)
        {
            if (stringValues is null) stringValues = new string[16];
            else if (_Count >= stringValues.Length) Resize(ref stringValues);
            stringValues[_Count++] = v;
        }

        public void AddBlob(byte[] v)
        {
            if (blobValues is null) blobValues = new byte[16][];
            else if (_Count >= blobValues.Length) Resize(ref blobValues);
            blobValues[_Count++] = v;
        }

        /// <summary>
        /// Adds a boxed value as fallback — routes it into the typed array by runtime type,
        /// or into objectValues for null / unknown types.
        /// </summary>
        public void AddValue(object v)
        {
            // Exact types are tested first; each match appends to its buffer and returns, so a
            // value is stored exactly once.
            if (v is int i) { AddInt32(i); return; }
            if (v is long l) { AddInt64(l); return; }
            if (v is double d) { AddDouble(d); return; }
            if (v is decimal m) { AddDecimal(m); return; }
            if (v is bool b) { AddBool(b); return; }
            if (v is System.Guid gu) { AddGuid(gu); return; }
            if (v is System.DateTime dt) { AddDateTime(dt); return; }
            if (v is string s) { AddString(s); return; }
            if (v is byte[] bl) { AddBlob(bl); return; }

            // Narrow integer types → widen to typed storage
            if (v is short sh) { AddInt32(sh); return; }
            // Every narrow integer fits in int without loss, so short, ushort, byte and sbyte all
            // go to the int buffer.
            if (v is ushort us) { AddInt32(us); return; }
            if (v is byte by) { AddInt32(by); return; }
            if (v is sbyte sb) { AddInt32(sb); return; }
            // float widens exactly to double, and uint widens exactly to long.
            if (v is float f) { AddDouble(f); return; }
            if (v is uint ui) { AddInt64(ui); return; }
            if (v is ulong ul) { AddInt64((long)ul); return; }

            // Null in a column that already uses a typed buffer: keep that buffer's slot aligned
            // and mark the row so GetBoxed reads it back as null.
            if (v is null && HasTypedBuffer())
            {
                int row = _Count;
                if (stringValues != null) { AddString(null!); return; }
                if (blobValues != null) { AddBlob(null!); return; }
                if (int32Values != null) AddInt32(default);
                else if (int64Values != null) AddInt64(default);
                else if (doubleValues != null) AddDouble(default);
                else if (decimalValues != null) AddDecimal(default);
                else if (BoolValues != null) AddBool(default);
                else if (guidValues != null) AddGuid(default);
                else AddDateTime(default);
                if (objectValues is null) objectValues = new object[Math.Max(16, row + 1)];
                else while (row >= objectValues.Length) Resize(ref objectValues);
                objectValues[row] = NullSlot;
                return;
            }

            // Unknown type or null → overflow bucket
            if (objectValues is null) objectValues = new object[16];
            else if (_Count >= objectValues.Length) Resize(ref objectValues);
            // Any unmatched type reaches this point, and so does a null when no typed buffer
            // exists; such a null is stored as a null entry in the object bucket.
            objectValues[_Count++] = v;
        }

        /// <summary>
        /// Returns the value at index i boxed as an <see langword="object"/>.
        /// </summary>
        public object GetBoxed(int i, EngineType? engine = null)
        {
            object raw;
            if (objectValues != null && i < objectValues.Length && ReferenceEquals(objectValues[i], NullSlot)) return null;
            // Apart from rows marked as null, buffers are checked in a fixed order and the first non-null one answers, so index i
            // is read from that buffer only. An index at or past Count but inside the array yields
            // the element type's default value. When no buffer exists yet, the result is null.
            if (int32Values != null) raw = int32Values[i];
            else if (int64Values != null) raw = int64Values[i];
            else if (doubleValues != null) raw = doubleValues[i];
            else if (decimalValues != null) raw = decimalValues[i];
            else if (BoolValues != null) raw = BoolValues[i];
            else if (guidValues != null) raw = guidValues[i];
            else if (dateTimeValues != null) raw = dateTimeValues[i];
            else if (stringValues != null) raw = stringValues[i];
            else if (blobValues != null) raw = blobValues[i];
            else if (objectValues != null)
            {
                // Only fallback values are converted: with an engine, ValueMapper.Map receives the
                // stored object, TargetDataType and that engine; without one, the object is
                // returned as stored.
                if (engine is { } e)
                    return ValueMapper.Map(objectValues[i], TargetDataType, e);
                else
                    return objectValues[i];
            }
            else return null;
            // Typed values are boxed and returned without any engine mapping.
            return raw;
        }

        /// <summary>
        /// Appends <paramref name="needed"/> values taken from <paramref name="src"/>:
        /// in order while the source has values, then randomly resampled.
        /// </summary>
        public void CopyTypedFrom(SeederTableColumn src, int needed)
        {
            // Example with srcCount 3 and needed 5: source indices 0, 1 and 2 are copied in order,
            // then two indices are drawn from 0 to 2 with Random.Shared, so repeats are possible.
            int srcCount = src.Count;
            // The source buffer is chosen in the same order GetBoxed uses, and each value is
            // appended through the matching AddXxx method, so Count grows by needed and the buffer
            // grows as usual. When the source has no typed buffer, values pass through GetBoxed
            // and AddValue without engine mapping.
            if (src.int32Values != null)
                for (int i = 0; i < needed; i++) AddInt32(src.int32Values[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.int64Values != null)
                for (int i = 0; i < needed; i++) AddInt64(src.int64Values[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.doubleValues != null)
                for (int i = 0; i < needed; i++) AddDouble(src.doubleValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.decimalValues != null)
                for (int i = 0; i < needed; i++) AddDecimal(src.decimalValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.BoolValues != null)
                for (int i = 0; i < needed; i++) AddBool(src.BoolValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.guidValues != null)
                for (int i = 0; i < needed; i++) AddGuid(src.guidValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.dateTimeValues != null)
                for (int i = 0; i < needed; i++) AddDateTime(src.dateTimeValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.stringValues != null)
                for (int i = 0; i < needed; i++) AddString(src.stringValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else if (src.blobValues != null)
                for (int i = 0; i < needed; i++) AddBlob(src.blobValues[i < srcCount ? i : Random.Shared.Next(srcCount)]);
            else
                for (int i = 0; i < needed; i++) AddValue(src.GetBoxed(i < srcCount ? i : Random.Shared.Next(srcCount)));
        }
        #region Legacy / Compatibility API

        /// <summary>
        /// Accessor that routes reads/writes to the appropriate typed storage.
        /// Allows <c>column.Values.Add(x)</c>, <c>column.Values.AddRange(xs)</c>,
        /// <c>column.Values[i]</c>, <c>column.Values.Count</c> in legacy paths.
        /// </summary>
        public ValuesAccessor Values => new ValuesAccessor(this);

        /// <summary>
        /// A readonly struct holding only a column reference: every Values call makes a new one,
        /// but all of them read and write the same column.
        /// </summary>
        public readonly struct ValuesAccessor
        {
            private readonly SeederTableColumn _col;
            public ValuesAccessor(SeederTableColumn col) => _col = col;

            /// <summary>
            /// Reads the shared count, so it always equals Count on the column.
            /// </summary>
            public int Count => _col._Count;

            public object? this[int i]
            {
                // No engine is passed, so fallback values come back exactly as stored.
                get => _col.GetBoxed(i);
            }

            /// <summary>
            /// Goes through AddValue, so the value is routed by its runtime type rather than by the
            /// column's declared type.
            /// </summary>
            public void Add(object value) => _col.AddValue(value);

            public void AddRange(System.Collections.Generic.IEnumerable<object> values)
            {
                // Items are added one at a time through AddValue; an empty sequence adds nothing.
                foreach (var v in values) _col.AddValue(v);
            }
        }
        #endregion

        private bool HasTypedBuffer() =>
            int32Values != null || int64Values != null || doubleValues != null || decimalValues != null || BoolValues != null
            || guidValues != null || dateTimeValues != null || stringValues != null || blobValues != null;

        /// <summary>
        /// Doubles the length, copies the existing items to the front of the new array, and
        /// replaces the caller's reference; 16 slots become 32 with the first 16 kept.
        /// </summary>
        private static void Resize<T>(ref T[] arr)
        {
            var n = new T[arr.Length * 2];
            arr.CopyTo(n, 0);
            arr = n;
        }
    }
}
