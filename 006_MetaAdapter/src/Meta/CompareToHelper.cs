/*
 * Orders two database values, or two rows of key values, by returning -1, 0 or 1, even when the
 * two sides hold different CLR types for the same column. CompareValues walks the key columns in
 * order and stops at the first column that differs. Each column goes through the typed
 * CompareValue overload, which handles GUID and fixed-width text columns first. Everything else
 * goes to the untyped overload, which picks a comparer from the runtime type of the left value and
 * then converts or casts the right value to match. Database nulls always sort before any real
 * value, and any failure is rethrown with both types named.
 */
using Util.Extensions;
using Util;
using System;
using System.Runtime.CompilerServices;
using Microsoft.SqlServer.Types;
using Meta.Extensions;
using System.Data.SqlTypes;
using System.Globalization;

namespace Meta
{
    /// <summary>
    /// Stateless, so every method can be called from any thread without setup.
    /// </summary>
    public static class CompareToHelper
    {
        /// <summary>
        /// Put at the front of every exception message raised here, so comparison failures can be
        /// told apart from other errors.
        /// </summary>
        private const string ERROR_START = "Comparison:";

        /// <summary>
        /// The column types only matter for GUID and fixed-width text columns; for all other
        /// columns the decision rests on the runtime types of the values.
        /// </summary>
        public static int CompareValue(object a, object b, ColumnType sourceType, ColumnType targetType, bool ignoreMilliseconds)
        {
            if (a.IsDbNull()) {
                return CompareNullWith(b);
            }
            // This check comes before the string check, so a GUID column held as text on one side
            // and as a Guid on the other is compared as GUIDs, not as plain strings.
            if (sourceType == ColumnType.GUID || targetType == ColumnType.GUID) {
                return CompareGuidWith(a.ToGuid(), b);
            }
            // Trailing-space trimming applies only when both values are strings and at least one
            // side is declared fixed width; a padded value compared with a non-string falls
            // through unchanged.
            if (a is string s_a && b is string s_b) {
                if (sourceType.IsTextFixedWidth() || targetType.IsTextFixedWidth()) {
                    return CompareFixedWidthStrings(s_a, s_b);
                }
            }
            // A null b is handled there, after a non-null a.
            return CompareValue(a, b, ignoreMilliseconds);
        }

        /// <summary>
        /// A null sorts before any value, and two nulls are equal.
        /// </summary>
        private static int CompareNullWith(object b)
        {
            return b.IsDbNull() ? 0 : -1;
        }

        /// <summary>
        /// Pads on either side are removed before an ordinal compare, so "ab   " and "ab" give 0,
        /// while leading spaces still count.
        /// </summary>
        private static int CompareFixedWidthStrings(string s, string t)
        {
            return String.Compare(s.TrimEnd(), t.TrimEnd(), StringComparison.Ordinal);
        }

        /// <summary>
        /// Both sides are turned into their canonical text form before comparing, so a string in
        /// any format accepted by the Guid constructor, or a 16-byte array, lines up with a native
        /// Guid.
        /// </summary>
        private static int CompareGuidWith(Guid a, object b)
        {
            if (b.IsDbNull()) {
                return 1;
            }
            // Any other type of b, or text or bytes the Guid constructor rejects, throws, and the
            // caller wraps that exception.
            return b switch {
                Guid guid => String.Compare(((Guid)a).ToString(), guid.ToString(), StringComparison.OrdinalIgnoreCase),
                string v_0 => String.Compare(((Guid)a).ToString(), new Guid(v_0).ToString(), StringComparison.Ordinal),
                byte[] v_0 => String.Compare(((Guid)a).ToString(), new Guid(v_0).ToString(), StringComparison.Ordinal),
                _ => throw new SwitchExpressionException($"{ERROR_START} type '{b.GetType()}' is not supported for Guid")
            };
        }

        /// <summary>
        /// Entry point when no column types are known; the runtime type of a picks the comparer, so
        /// swapping a and b can take a different path and convert values differently.
        /// </summary>
        public static int CompareValue(object a, object b, bool ignoreMilliseconds)
        {
            try {
                if (a.IsDbNull()) {
                    return CompareNullWith(b);
                }
                // Null is checked on both sides before the type dispatch, so none of the typed
                // comparers below is handed a null b from here.
                if (b.IsDbNull()) {
                    return 1;
                }
                // Integral and fractional numbers are routed by type code because each boxed
                // number must be unboxed as its exact type before it can be widened.
                Type type = a.GetType();
                if (Helper.IsIntegralNumber(type)) {
                    return CompareIntegralNumberWith(type, a, b);
                }
                if (Helper.IsFractionalNumber(type)) {
                    return CompareFractionalNumberWith(type, a, b);
                }
                return a switch {
                    char v_0 => CompareCharWith(v_0, b),
                    string v_1 => CompareStringWith(v_1, b),
                    DateTime v_2 => CompareDateTimeWith(v_2, b, ignoreMilliseconds),
                    DateTimeOffset v_3 => CompareDateTimeWith(v_3.UtcDateTime, b, ignoreMilliseconds),
                    TimeSpan v_4 => CompareTimeWith(v_4, b),
                    bool v_5 => CompareBooleanWith(v_5, b),
                    byte[] v_6 => CompareByteArrayWith(v_6, b),
                    Guid v_7 => CompareGuidWith(v_7, b),
                    SqlHierarchyId v_8 => CompareHierarchyIdWith(v_8, b),
                    _ => throw new SwitchExpressionException($"{ERROR_START} type '{a.GetType()}' and '{b.GetType()}' are not comparable")
                };
            }
            catch (Exception ex) {
                // The original exception is kept as the inner exception, so a FormatException from
                // parsing or an InvalidCastException from a conversion can still be seen.
                throw new Exception($"{ERROR_START} attempt to compare '{a.GetType()}' with '{b.GetType()}' failed with: {ex.Message}", ex);
            }
        }

        /// <summary>
        /// Single is widened to double and shares the tolerant double comparer; decimal keeps exact
        /// decimal arithmetic.
        /// </summary>
        private static int CompareFractionalNumberWith(Type type, object a, object b)
        {
            return Type.GetTypeCode(type) switch {
                TypeCode.Single => CompareDoubleWith((float)a, b),
                TypeCode.Double => CompareDoubleWith((double)a, b),
                TypeCode.Decimal => CompareDecimalWith((decimal)a, b),
                _ => throw new SwitchExpressionException($"{ERROR_START} unknown source type of '{b.GetType()}'")
            };
        }

        /// <summary>
        /// Every signed and small unsigned type is widened to long without loss; only ulong needs
        /// its own path, because values above long.MaxValue do not fit.
        /// </summary>
        private static int CompareIntegralNumberWith(Type type, object a, object b)
        {
            return Type.GetTypeCode(type) switch {
                TypeCode.SByte => CompareLongWith((sbyte)a, b),
                TypeCode.Byte => CompareLongWith((byte)a, b),
                TypeCode.Int16 => CompareLongWith((short)a, b),
                TypeCode.UInt16 => CompareLongWith((ushort)a, b),
                TypeCode.Int32 => CompareLongWith((int)a, b),
                TypeCode.UInt32 => CompareLongWith((uint)a, b),
                TypeCode.Int64 => CompareLongWith((long)a, b),
                TypeCode.UInt64 => CompareULongWith((ulong)a, b)
                ,
                _ => throw new SwitchExpressionException($"{ERROR_START} unknown source type of '{b.GetType()}'")
            };
        }

        /// <summary>
        /// Works on the difference a minus b, so mixed numeric types are compared once they are all
        /// turned into double.
        /// </summary>
        private static int CompareDoubleWith(double a, object b)
        {
            double diff = b switch {
                byte v => a - v,
                sbyte v_0 => a - v_0,
                short v_1 => a - v_1,
                ushort v_2 => a - v_2,
                int v_3 => a - v_3,
                uint v_4 => a - v_4,
                long v_5 => a - v_5,
                ulong v_6 => a - v_6,
                float v_7 => a - v_7,
                double v_8 => a - v_8,
                decimal v_9 => a - (double)v_9,
                _ => a - Convert.ToDouble(b)
            };
            // A gap below 0.0001 counts as equal, which absorbs float and rounding noise: for a =
            // 1.00005 and b = 1, diff is 0.00005, so the result is 0.
            return Math.Abs(diff) < 0.0001
                ? 0
                : ((diff < 0) ? (-1) : 1);
        }

        /// <summary>
        /// Text on the right side is parsed into a hierarchy id first, so "/1/2/" stored as text
        /// matches a native value.
        /// </summary>
        private static int CompareHierarchyIdWith(SqlHierarchyId a, object o)
        {
            if (o is SqlHierarchyId temp) {
                return CompareHierarchyIds(a, temp);
            }
            else if (o is string s) {
                return CompareHierarchyIds(a, ParseHierarchyPath(s));
            }
            else {
                throw new ArgumentException($"{ERROR_START} invalid comparison of SqlHierarchyId to {o.GetType()}");
            }
        }

        /// <summary>
        /// Paths already starting with '/' are used as given; dotted forms are turned into slash
        /// form, so "1.2" becomes "/1/2/".
        /// </summary>
        private static SqlHierarchyId ParseHierarchyPath(string path)
        {
            return SqlHierarchyId.Parse(path.StartsWith('/') ? path : "/" + path.Replace('.', '/') + "/" );
        }

        /// <summary>
        /// Relies on the ordering operators of SqlHierarchyId, which put a parent before its
        /// children.
        /// </summary>
        private static int CompareHierarchyIds(SqlHierarchyId id, SqlHierarchyId id2)
        {
            return id == id2 ? 0 : id < id2 ? -1 : 1;
        }

        /// <summary>
        /// Orders the arrays byte by byte as unsigned values, in the same way as a dictionary
        /// orders words.
        /// </summary>
        private static int CompareByteArrayWith(byte[] a, object b)
        {
            if (a.IsDbNull()) {
                return CompareNullWith(b);
            }
            if (b.IsDbNull()) {
                return 1;
            }
            if (!(b is byte[] array)) {
                throw new ArgumentException($"{ERROR_START} cannot compare byte[] to another type");
            }
            // Only the shared prefix is walked, so a shorter array cannot be indexed past its end.
            int num = Math.Min(a.Length, array.Length);
            for (int i = 0; i < num; i++) {
                if (a[i] < array[i]) {
                    return -1;
                }
                if (a[i] > array[i]) {
                    return 1;
                }
            }
            // When one array is a prefix of the other, the shorter one comes first: {1,2} against
            // {1,2,0} gives -1.
            return a.Length < array.Length ? -1 : ((a.Length > array.Length) ? 1 : 0);
        }

        /// <summary>
        /// The right value is turned into a bool before comparing, with false ordered before true.
        /// </summary>
        private static int CompareBooleanWith(bool a, object b)
        {
            if (a.IsDbNull()) {
                return CompareNullWith(b);
            }
            if (b.IsDbNull()) {
                return 1;
            }
            // Text that ToBoolNullable cannot read counts as false; integers count as true when
            // non-zero, but a decimal counts as true only when it is exactly 1 or -1, so 2m is
            // false.
            return b switch {
                string value => CompareBooleans(a, value.ToBoolNullable() ?? false),
                bool b2 => CompareBooleans(a, b2),
                sbyte v_0 => CompareBooleans(a, v_0 != 0),
                byte v_1 => CompareBooleans(a, v_1 != 0),
                short v_2 => CompareBooleans(a, v_2 != 0),
                ushort v_3 => CompareBooleans(a, v_3 != 0),
                int v_4 => CompareBooleans(a, v_4 != 0),
                uint v_5 => CompareBooleans(a, v_5 != 0),
                long v_6 => CompareBooleans(a, v_6 != 0),
                ulong v_7 => CompareBooleans(a, v_7 != 0),
                decimal d => CompareBooleans(a, d == -1 || d == 1),
                _ => throw new SwitchExpressionException(b.GetType())
            };
        }

        /// <summary>
        /// false sorts before true, as in the numeric 0 and 1 encoding.
        /// </summary>
        private static int CompareBooleans(bool b, bool b2)
        {
            return (b == b2) ? 0 : ((!b) ? (-1) : 1);
        }

        /// <summary>
        /// Only the hour, minute and second components are compared, so days and fractions of a
        /// second never take part: 1.02:00:00 and 02:00:00 give 0.
        /// </summary>
        private static int CompareTimeWith(TimeSpan a, object b)
        {
            if (a.IsDbNull()) {
                return CompareNullWith(b);
            }
            if (b.IsDbNull()) {
                return 1;
            }
            // With a DateTime on the right, only its time of day is used and its date is ignored.
            if (b is DateTime dateTime) {
                int num = CompareIntegers(a.Hours, dateTime.Hour);
                if (num != 0) {
                    return num;
                }
                num = CompareIntegers(a.Minutes, dateTime.Minute);
                if (num != 0) {
                    return num;
                }
                return CompareIntegers(a.Seconds, dateTime.Second);
            }
            if (b is TimeSpan timeSpan) {
                int num2 = CompareIntegers(a.Hours, timeSpan.Hours);
                if (num2 != 0) {
                    return num2;
                }
                num2 = CompareIntegers(a.Minutes, timeSpan.Minutes);
                if (num2 != 0) {
                    return num2;
                }
                return CompareIntegers(a.Seconds, timeSpan.Seconds);
            }
            throw new SwitchExpressionException($"{ERROR_START} type '{b.GetType()}' is not valid");
        }

        /// <summary>
        /// Returns exactly -1, 0 or 1 rather than a difference, so callers can return the result
        /// directly without overflow.
        /// </summary>
        private static int CompareIntegers(int a, int b)
        {
            return (a == b) ? 0 : ((a < b) ? (-1) : 1);
        }

        private static int CompareLongs(long a, long b)
        {
            return (a == b) ? 0 : ((a < b) ? (-1) : 1);
        }

        private static int CompareULongs(ulong a, ulong b)
        {
            return (a == b) ? 0 : ((a < b) ? (-1) : 1);
        }

        /// <summary>
        /// Any signed or small unsigned left value arrives here already widened to long.
        /// </summary>
        private static int CompareLongWith(long a, object b)
        {
            if (a.IsDbNull()) {
                return CompareNullWith(b);
            }
            if (b.IsDbNull()) {
                return 1;
            }
            // A ulong above long.MaxValue is larger than any long, so the result is -1; text goes
            // through Convert.ToInt64 and throws when it is not a whole number.
            return b switch {
                sbyte v_0 => CompareLongs(a, v_0),
                byte v_1 => CompareLongs(a, v_1),
                short v_2 => CompareLongs(a, v_2),
                ushort v_3 => CompareLongs(a, v_3),
                int v_4 => CompareLongs(a, v_4),
                uint v_5 => CompareLongs(a, v_5),
                long v_6 => CompareLongs(a, v_6),
                ulong v_7 => (v_7 <= long.MaxValue) ? CompareLongs(a, (long)v_7) : (-1),
                double v_8 => CompareDoubles(a, v_8),
                decimal v_9 => CompareDecimals(a, v_9),
                string v_10 => CompareLongs(a, Convert.ToInt64(v_10)),
                bool v_11 => CompareBooleans(a != 0, v_11),
                _ => throw new SwitchExpressionException($"{ERROR_START} type '{b.GetType()}' does not match comparison with long")
            };
        }

        /// <summary>
        /// Mirrors the long comparer, but for the one type whose range goes above long.MaxValue.
        /// </summary>
        private static int CompareULongWith(ulong a, object b)
        {
            if (a.IsDbNull()) {
                return CompareNullWith(b);
            }
            if (b.IsDbNull()) {
                return 1;
            }
            // Any negative signed value on the right is below every ulong, so it gives 1 without
            // being cast, which would otherwise wrap round to a huge number.
            return b switch {
                sbyte v_0 => (v_0 >= 0) ? CompareULongs(a, (ulong)v_0) : 1,
                byte v_1 => CompareULongs(a, v_1),
                short v_2 => (v_2 >= 0) ? CompareULongs(a, (ulong)v_2) : 1,
                ushort v_3 => CompareULongs(a, v_3),
                int v_4 => (v_4 >= 0) ? CompareULongs(a, (ulong)v_4) : 1,
                uint v_5 => CompareULongs(a, v_5),
                long v_6 => (v_6 >= 0) ? CompareULongs(a, (ulong)v_6) : 1,
                ulong v_7 => CompareULongs(a, v_7),
                double v_8 => CompareDoubles(a, v_8),
                decimal v_9 => CompareDecimals(a, v_9),
                string v_10 => CompareULongs(a, Convert.ToUInt64(v_10)),
                bool v_11 => CompareBooleans(a != 0, v_11),
                _ => throw new SwitchExpressionException($"{ERROR_START} type '{b.GetType()}' does not match comparison with ulong")
            };
        }

        /// <summary>
        /// Exact decimal comparison, so 1.10m and 1.1m are equal.
        /// </summary>
        private static int CompareDecimals(decimal d, decimal d2)
        {
            return (d == d2) ? 0 : ((d < d2) ? (-1) : 1);
        }

        /// <summary>
        /// No tolerance is applied here, unlike CompareDoubleWith, so a long against 3.00000001
        /// gives -1.
        /// </summary>
        private static int CompareDoubles(double d, double d2)
        {
            return (d < d2) ? (-1) : ((d > d2) ? 1 : 0);
        }

        /// <summary>
        /// A double on the right moves the decimal to double, which can lose precision for decimals
        /// with many digits; text is parsed with Convert.ToDecimal.
        /// </summary>
        private static int CompareDecimalWith(decimal d, object o)
        {
            if (o.IsDbNull()) {
                return 1;
            }
            // A decimal left value counts as true only when it is exactly 1 or -1, matching
            // CompareBooleanWith.
            return o switch {
                byte v_0 => CompareDecimals(d, v_0),
                short v_1 => CompareDecimals(d, v_1),
                int v_2 => CompareDecimals(d, v_2),
                long v_3 => CompareDecimals(d, v_3),
                double v_4 => CompareDoubles((double)d, v_4),
                decimal v_5 => CompareDecimals(d, v_5),
                string s => CompareDecimals(d, Convert.ToDecimal(s)),
                bool v_6 => CompareBooleans(((d == -1 || d == 1) ? true : false), v_6),
                _ => throw new SwitchExpressionException($"{ERROR_START} type '{o.GetType()}' is not valid")
            };
        }

        /// <summary>
        /// Compares calendar fields one at a time from year down to millisecond, which matches time
        /// order for values in the same calendar; the DateTime Kind is not consulted.
        /// </summary>
        private static int CompareDateTimeWith(DateTime d, object o, bool ignoreMilliseconds)
        {
            if (o == null) {
                return 1;
            }
            // The rebuilt value has a zero millisecond component; the actual ignoring of
            // milliseconds happens at the seconds step below.
            if (ignoreMilliseconds) {
                d = new DateTime(d.Year, d.Month, d.Day, d.Hour, d.Minute, d.Second);
                if (d.Millisecond >= 500) {
                    d = d.AddSeconds(1);
                }
            }
            // Offsets on the right are moved to UTC, matching how a DateTimeOffset on the left is
            // turned into UtcDateTime by the caller.
            if (o is DateTimeOffset temp) {
                o = temp.UtcDateTime;
            }
            // The first field that differs decides the result.
            if (o is DateTime dateTime) {
                int num = CompareIntegers(d.Year, dateTime.Year);
                if (num != 0) {
                    return num;
                }
                num = CompareIntegers(d.Month, dateTime.Month);
                if (num != 0) {
                    return num;
                }
                num = CompareIntegers(d.Day, dateTime.Day);
                if (num != 0) {
                    return num;
                }
                num = CompareIntegers(d.Hour, dateTime.Hour);
                if (num != 0) {
                    return num;
                }
                num = CompareIntegers(d.Minute, dateTime.Minute);
                if (num != 0) {
                    return num;
                }
                num = CompareIntegers(d.Second, dateTime.Second);
                // When milliseconds are ignored, the seconds result is final even when it is 0, so
                // 10:00:05.300 and 10:00:05.900 give 0.
                if (num != 0 | ignoreMilliseconds) {
                    return num;
                }
                return CompareIntegers(d.Millisecond, dateTime.Millisecond);
            }
            // Against a TimeSpan, only the time of day of d is compared, and the date part is
            // dropped.
            if (o is TimeSpan timeSpan) {
                int num2 = CompareIntegers(d.Hour, timeSpan.Hours);
                if (num2 != 0) {
                    return num2;
                }
                num2 = CompareIntegers(d.Minute, timeSpan.Minutes);
                if (num2 != 0) {
                    return num2;
                }
                num2 = CompareIntegers(d.Second, timeSpan.Seconds);
                if (num2 != 0) {
                    return num2;
                }
                num2 = CompareIntegers(d.Second, timeSpan.Seconds);
                if (num2 != 0 | ignoreMilliseconds) {
                    return num2;
                }
                return CompareIntegers(d.Millisecond, timeSpan.Milliseconds);
            }
            // Text is parsed with the invariant culture, and on success the comparison restarts
            // with the parsed DateTime.
            if (o is string s && DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime d2)) {
                return CompareDateTimeWith(d, d2, ignoreMilliseconds);
            }
            // Any other type is turned into invariant text and sent through the string path once
            // more; if that text does not parse as a date, the next call reaches the exception
            // below, for example an int 5 becomes "5" and throws.
            if (!(o is string)) {
                return CompareDateTimeWith(d, Convert.ToString(o, CultureInfo.InvariantCulture), ignoreMilliseconds );
            }
            throw new ArgumentException($"{ERROR_START} could not compare DateTime with object of type {o.GetType()}");
        }

        /// <summary>
        /// With a number on the right, the left string must parse as that kind of number, or
        /// Convert throws; text against text is ordinal and case sensitive.
        /// </summary>
        private static int CompareStringWith(string s, object o)
        {
            return o.IsDbNull()
                ? 1
                : o switch {
                    char c => String.Compare(s, c.ToString(), StringComparison.Ordinal),
                    string v_0 => String.Compare(s, v_0, StringComparison.Ordinal),
                    byte v_1 => CompareLongs(Convert.ToInt64(s), v_1),
                    short v_2 => CompareLongs(Convert.ToInt64(s), v_2),
                    int v_3 => CompareLongs(Convert.ToInt64(s), v_3),
                    long v_4 => CompareLongs(Convert.ToInt64(s), v_4),
                    double v_5 => CompareDoubles(Convert.ToDouble(s), v_5),
                    decimal v_6 => CompareDecimals(Convert.ToDecimal(s), v_6),
                    Guid v_7 => String.Compare(s, v_7.ToString(), StringComparison.OrdinalIgnoreCase),
                    SqlHierarchyId v_8 => String.Compare(s, v_8.ToString(), StringComparison.OrdinalIgnoreCase),
                    _ => throw new SwitchExpressionException($"{ERROR_START} unsupported for string and type {o.GetType()}")
                };
        }

        /// <summary>
        /// With an integer on the right, the char is compared by its UTF-16 code unit, so 'A'
        /// against 65 gives 0.
        /// </summary>
        private static int CompareCharWith(char s, object o)
        {
            return o.IsDbNull()
                ? 1
                : o switch {
                    char v_0 => CompareChars(s, v_0),
                    string v_1 => String.Compare(s.ToString(), v_1, StringComparison.Ordinal),
                    byte v_2 => CompareLongs(Convert.ToInt64(s), v_2),
                    short v_3 => CompareLongs(Convert.ToInt64(s), v_3),
                    int v_4 => CompareLongs(Convert.ToInt64(s), v_4),
                    long v_5 => CompareLongs(Convert.ToInt64(s), v_5),
                    double v_6 => CompareDoubles((double)s, v_6),
                    decimal v_7 => CompareDecimals((decimal)s, v_7),
                    Guid v_8 => String.Compare(s.ToString(), v_8.ToString(), StringComparison.OrdinalIgnoreCase),
                    SqlHierarchyId v_9 => String.Compare(s.ToString(), v_9.ToString(), StringComparison.OrdinalIgnoreCase),
                    _ => throw new SwitchExpressionException($"{ERROR_START} unsupported for string and type {o.GetType()}")
                };
        }

        private static int CompareChars(char a, char b)
        {
            return (a == b) ? 0 : ((a < b) ? (-1) : 1);
        }

        /// <summary>
        /// Ordering is row-key order: column 0 decides, later columns only break ties. The loop
        /// runs over keysA, so keysB and both type arrays must be at least as long; empty keys give
        /// 0.
        /// </summary>
        public static int CompareValues(object[] keysA, object[] keysB, ColumnType[] typesA, ColumnType[] typesB, bool ignoreMilliseconds)
        {
            for (int i = 0; i < keysA.Length; i++) {
                int num = CompareValue(keysA[i], keysB[i], typesA[i], typesB[i], ignoreMilliseconds);
                if (num != 0) {
                    return num;
                }
            }
            return 0;
        }
    }
}
