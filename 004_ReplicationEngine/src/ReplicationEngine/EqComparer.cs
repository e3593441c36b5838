/*
 * Decides whether a source value and a target value should count as equal when their types may
 * differ. The public CompareValue first handles null-like values, then date-time offsets, then
 * column-type rules for dates, intervals, fixed-width text, GUIDs, XML and spatial data. Anything
 * else falls through to the private CompareValue, which dispatches on the runtime type of the
 * source value and converts the target value towards it. Arrays recurse element by element through
 * that same private dispatcher, so nested elements follow the same rules.
 */
using ReplicationEngine.Options;
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Xml;
using Microsoft.XmlDiffPatch;
using Meta.Extensions;
using Util.Extensions;
using Util.Helpers;

namespace ReplicationEngine;

public static class EqComparer
{
    /// <summary>
    /// TOLERANCE is the threshold below which a fractional number counts as false in boolean
    /// comparisons; the float and double values are relative tolerances; GEO_TOLERANCE is an
    /// absolute distance between points.
    /// </summary>
    private const double TOLERANCE = 0.0001;
    private const double TOLERANCE_FLOAT = 0.00001;
    private const double TOLERANCE_DOUBLE = 0.00000000000001;
    private const double GEO_TOLERANCE = 1e-6;

    public static bool CompareValue(
        object a,
        object b,
        Meta.ColumnType sourceType,
        Meta.ColumnType targetType,
        ValueComparisonOptions options
    ) {
        // Any exception from the checks below is rethrown as an ArgumentException whose message is
        // the original message with the method name in front.
        try {
            // Null-like values are handled first, so none of the branches below sees such a value
            // on either side.
            if (a.IsDbNull())
                return CompareNull(b, options);
            if (b.IsDbNull())
                return CompareNull(a, options);
            // Offsets are handled before the DATE truncation, so an offset on either side is
            // compared as a UTC instant whatever the column types are.
            if (a is DateTimeOffset || b is DateTimeOffset)
                return CompareDateTimeOffset(a, b, options);
            if (sourceType == Meta.ColumnType.DATE || targetType == Meta.ColumnType.DATE) {
                // For DATE columns the time part is dropped, so 2020-01-01 13:45 and 2020-01-01
                // 00:00 compare as equal.
                a = a is DateTime dt ? dt.Date : a is DateTimeOffset dto ? dto.Date.Date : a;
                b = b is DateTime dt2 ? dt2.Date : b is DateTimeOffset dto2 ? dto2.Date.Date : b;
            }
            if (sourceType == Meta.ColumnType.INTERVAL || targetType == Meta.ColumnType.INTERVAL) {
                a = IntervalAsTimeSpan(a);
                b = IntervalAsTimeSpan(b);
            }
            // This branch applies only when both sides are strings; otherwise the value falls
            // through to the later checks.
            if (
                (sourceType.IsTextFixedWidth() || targetType.IsTextFixedWidth())
                && a is string sourceStr
                && b is string destStr
            )
                return CompareFixedWidthStrings(sourceStr, destStr, options.IgnoreNullCharacter);
            if (sourceType == Meta.ColumnType.GUID || targetType == Meta.ColumnType.GUID)
                return CompareGuid(a, b);
            if (sourceType == Meta.ColumnType.XML || targetType == Meta.ColumnType.XML)
                return CompareXml(a, b, options);
            if (sourceType.IsGeo() || targetType.IsGeo())
                return CompareGeometry(a, b);
            return CompareValue(a, b, options);
        } catch (Exception e) {
            throw new ArgumentException(nameof(CompareValue) + ": " + e.Message);
        }
    }

    /// <summary>
    /// A decimal is read as seconds with its fraction kept to the tick: 1.5 becomes 15,000,000
    /// ticks, which is 1.5 s. Other numbers go through double seconds, so 90 becomes 1 min 30 s;
    /// values that are not numbers are returned unchanged.
    /// </summary>
    private static object IntervalAsTimeSpan(object value) {
        if (value is decimal)
            return TimeSpan.FromTicks(decimal.ToInt64((decimal)value * 10000000));
        return Util.Helper.IsNumber(value)
            ? TimeSpan.FromSeconds(Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture))
            : value;
    }

    /// <summary>
    /// An empty byte array always matches null, but an empty string or a '\0' char matches null
    /// only when the matching option is set.
    /// </summary>
    private static bool CompareNull(object otherValue, ValueComparisonOptions opts) {
        return otherValue switch {
            null or DBNull => true,
            string { Length: 0 } when opts.EmptyStringsSameAsNulls => true,
            byte[] { Length: 0 } => true,
            char c when opts.IgnoreNullCharacter && c == 0 => true,
            _ => false,
        };
    }

    private static bool CompareValue(
        object a,
        object b,
        ValueComparisonOptions opts
    ) {
        // Only the source value's type picks the comparison; the target value is converted towards
        // it. A failed integral or fractional conversion gives false instead of an exception.
        var aType = a.GetType();
        if (Meta.Helper.IsIntegralNumber(aType))
            try {
                return CompareIntegralNumberWith(aType, a, b);
            } catch (Exception e) when (e is FormatException or InvalidCastException or OverflowException) {
                return false;
            }

        if (Meta.Helper.IsFractionalNumber(aType))
            try {
                return CompareFractionalNumberWith(aType, a, b);
            } catch (Exception e) when (e is FormatException or InvalidCastException or OverflowException) {
                return false;
            }

        // IEnumerable must come last, because string and byte[] are also IEnumerable and would
        // otherwise be compared element by element.
        return a switch {
            string sourceStr
                => CompareStringWith(sourceStr, b, opts.IgnoreNullCharacter),

            char c
                => CompareStringWith(c.ToString(), b, opts.IgnoreNullCharacter),

            DateTime dt
                => CompareDateTimeWith(dt, b, opts.IgnoreFractionalSeconds),

            TimeSpan ts
                => CompareTimeWith(ts, b, opts.IgnoreFractionalSeconds),

            bool bol
                => CompareBooleanWith(bol, b),

            byte[] bytes
                => CompareByteArrayWith(bytes, b),

            Guid guid
                => CompareGuidWith(guid, b),

            Microsoft.SqlServer.Types.SqlHierarchyId sqlId
                => CompareSqlHierarchyIdWith(sqlId, b),

            IEnumerable arr
                => CompareArrayWith(arr, b, opts),

            _ => a.Equals(b)
        };
    }

    private static bool CompareArrayWith(IEnumerable a, object b, ValueComparisonOptions opts) {
        // A string is rejected here because it would otherwise be enumerated as characters.
        if (b is string || b is not IEnumerable)
            return false;

        var enumA = a.GetEnumerator();
        var enumB = ((IEnumerable)b).GetEnumerator();

        // Both enumerators advance together, so a length difference shows up at the first step
        // where only one of them has an element left.
        while (true) {
            var moreA = enumA.MoveNext();
            var moreB = enumB.MoveNext();
            if (moreA != moreB)
                return false;
            if (!moreA)
                break;
            var valA = enumA.Current;
            var valB = enumB.Current;

            // Null-like elements are matched through CompareNull, so the nullability options apply
            // inside arrays too.
            if (valA.IsDbNull()) {
                if (!CompareNull(valB, opts)) return false;
                continue;
            }

            if (valB.IsDbNull()) {
                if (!CompareNull(valA, opts)) return false;
                continue;
            }

            if (!CompareValue(valA, valB, opts)) return false;
        }

        return true;
    }

    private static bool CompareGeometry(object a, object b) {
        var strA = Convert.ToString(a);
        var strB = Convert.ToString(b);

        if (strA.EqualsSimple(strB))
            return true;

        // If the texts differ, the values are compared as coordinate lists, so the same shape
        // written with slightly different numbers can still match.
        return CompareGeometryPoint(strA, strB);

        bool CompareGeometryPoint(string sa, string sb) {
            var aParts = SqlHelper.SpatialExtractCoordinates(sa);
            var bParts = SqlHelper.SpatialExtractCoordinates(sb);

            if (aParts.Length != bParts.Length)
                return false;

            // Coordinates are read as x,y pairs, so an odd count cannot be paired and is rejected.
            if (aParts.Length % 2 != 0)
                return false;

            for (var i = 0; i < aParts.Length; i += 2) {
                var aX = Util.Helper.AsDoubleSafe(aParts[i].AsSpan());
                var bX = Util.Helper.AsDoubleSafe(bParts[i].AsSpan());
                var aY = Util.Helper.AsDoubleSafe(aParts[i + 1].AsSpan());
                var bY = Util.Helper.AsDoubleSafe(bParts[i + 1].AsSpan());

                var equal = aX == bX && aY == bY;
                if (equal)
                    continue;

                // Points within GEO_TOLERANCE of each other match: (1, 2) and (1.0000005, 2) are
                // 5e-7 apart, so they pass.
                var distance = CalculateDistance(aX, aY, bX, bY);
                if (distance > GEO_TOLERANCE)
                    return false;
            }

            return true;
        }

        static double CalculateDistance(double a0, double a1, double b0, double b1) {
            var x = a0 - b0;
            var y = a1 - b1;
            return Math.Sqrt(Math.Abs(x * x) + Math.Abs(y * y));
        }
    }

    /// <summary>
    /// A byte array or string source is turned into a Guid first. A malformed value throws, and the
    /// public entry rethrows that as an ArgumentException.
    /// </summary>
    private static bool CompareGuid(object sourceValue, object targetValue)
        => sourceValue switch {
            Guid g => CompareGuidWith(g, targetValue),
            byte[] b => CompareGuidWith(new Guid(b), targetValue),
            string s => CompareGuidWith(new Guid(s), targetValue),
            _ => false,
        };

    private static bool CompareGuidWith(Guid g, object o) {
        var guid = Util.Helper.ToGuid(o);
        return g == guid;
    }

    private static bool CompareXml(object sourceValue, object targetValue, ValueComparisonOptions opts) {
        if (sourceValue is not string a || targetValue is not string b)
            return false;

        try {
            // When either side is empty there is nothing to parse, so plain string rules decide.
            if (!a.HasContent() || !b.HasContent())
                return CompareStringWith(a, b, opts.IgnoreNullCharacter);

            // Child order, namespaces and prefixes are ignored, so the same elements reordered or
            // with different prefixes still count as equal.
            var options = XmlDiffOptions.IgnoreChildOrder
                | XmlDiffOptions.IgnoreNamespaces
                | XmlDiffOptions.IgnorePrefixes;
            var xmldiff = new XmlDiff(options);
            var readerA = XmlReader.Create(new StringReader(a));
            var readerB = XmlReader.Create(new StringReader(b));
            return xmldiff.Compare(readerA, readerB);
        } catch {
            return CompareStringWith(a, b, opts.IgnoreNullCharacter);
        }
    }

    /// <summary>
    /// The single-precision case widens to double before its tolerance is applied. An unexpected
    /// type code throws, and the private dispatcher does not catch that exception type.
    /// </summary>
    private static bool CompareFractionalNumberWith(Type type, object a, object b)
        => Type.GetTypeCode(type) switch {
            TypeCode.Single => CompareFloatWith((Single)a, b),
            TypeCode.Double => CompareDoubleWith((Double)a, b),
            TypeCode.Decimal => CompareDecimalWith((Decimal)a, b),
            var tc => throw new SwitchExpressionException(tc)
        };

    /// <summary>
    /// All signed and smaller unsigned types widen to long. Only UInt64 needs its own path, because
    /// its upper half does not fit in a long.
    /// </summary>
    private static bool CompareIntegralNumberWith(Type type, object a, object b)
        => Type.GetTypeCode(type) switch {
            TypeCode.SByte => CompareLongWith((SByte)a, b),
            TypeCode.Byte => CompareLongWith((Byte)a, b),
            TypeCode.Int16 => CompareLongWith((Int16)a, b),
            TypeCode.UInt16 => CompareLongWith((UInt16)a, b),
            TypeCode.Int32 => CompareLongWith((Int32)a, b),
            TypeCode.UInt32 => CompareLongWith((UInt32)a, b),
            TypeCode.Int64 => CompareLongWith((Int64)a, b),
            TypeCode.UInt64 => CompareULongWith((UInt64)a, b),
            var tc => throw new SwitchExpressionException(tc)
        };

    private static bool CompareSqlHierarchyIdWith(Microsoft.SqlServer.Types.SqlHierarchyId id, object o)
        => o switch {
            Microsoft.SqlServer.Types.SqlHierarchyId sql => id.ToString() == sql.ToString(),
            string s => id.ToString() == s,
            _ => false
        };

    private static bool CompareByteArrayWith(byte[] a, object b) {
        return b switch {
            byte[] arr => a.AsSpan().SequenceEqual(arr.AsSpan()),
            string str => Encoding.UTF8.GetBytes(str).AsSpan().SequenceEqual(a),
            _ => false
        };
    }

    /// <summary>
    /// Numbers count as true when they are nonzero. Fractional numbers must reach TOLERANCE in
    /// magnitude, so 0.00005 counts as false.
    /// </summary>
    private static bool CompareBooleanWith(bool a, object b)
        => b switch {
            bool boolB => a == boolB,
            sbyte sbyteB => a == (sbyteB != 0),
            byte byteB => a == (byteB != 0),
            short shortB => a == (shortB != 0),
            ushort ushortB => a == (ushortB != 0),
            int intB => a == (intB != 0),
            uint uintB => a == (uintB != 0),
            long longB => a == (longB != 0),
            ulong ulongB => a == (ulongB != 0),
            float floatB => a == (Math.Abs(floatB) >= TOLERANCE),
            double doubleB => a == (Math.Abs(doubleB) >= TOLERANCE),
            decimal decimalB => a == (Math.Abs((double)decimalB) >= TOLERANCE),
            string strB => a == strB.ToNullableBoolean(),
            DBNull _ => false,
            null => false,
            _ => a == Convert.ToBoolean(b),
        };

    private static bool CompareLongWith(Int64 l, object o)
        => o.IsDbNull() ? false
        : o is UInt64 ul ? l >= 0 && l == (long)ul
        : o is decimal m ? l == m
        : o is double or float ? Convert.ToDouble(o) % 1 == 0 && l == Convert.ToInt64(o)
        : l == Convert.ToInt64(o);

    private static bool CompareULongWith(UInt64 l, object o)
        => o.IsDbNull() ? false
        : o is decimal m ? l == m
        : o is double or float ? Convert.ToDouble(o) % 1 == 0 && l == Convert.ToUInt64(o)
        : l == Convert.ToUInt64(o);

    private static bool CompareDoubleWith(double a, object o) {
        var b = o is double d ? d : Convert.ToDouble(o, System.Globalization.CultureInfo.InvariantCulture);
        if (a == b) return true;

        // The tolerance is relative to the larger magnitude. Comparing 100000.0 with a float
        // 100000.5, the difference 0.5 is within 1e-5 × 100000.5 ≈ 1.0, so the values match.
        var tolerance = o is float ? TOLERANCE_FLOAT : TOLERANCE_DOUBLE;
        return Math.Abs(a - b) <= tolerance * Math.Max(Math.Abs(a), Math.Abs(b));
    }

    private static bool CompareFloatWith(double a, object o) {
        var b = o is double d ? d : Convert.ToDouble(o, System.Globalization.CultureInfo.InvariantCulture);
        if (a == b) return true;

        return Math.Abs(a - b) <= TOLERANCE_FLOAT * Math.Max(Math.Abs(a), Math.Abs(b));
    }

    private static bool CompareDecimalWith(decimal a, object o) {
        var b = o is decimal d ? d : Convert.ToDecimal(o, System.Globalization.CultureInfo.InvariantCulture);
        if (a == b) return true;

        // When the other side is a decimal or an integer, the tolerance is zero, so only exact
        // equality passes.
        var tolerance = o is float ? 0.00001m : o is double ? 0.00000000000001m : 0;
        return Math.Abs(a - b) <= tolerance * Math.Max(Math.Abs(a), Math.Abs(b));
    }

    /// <summary>
    /// A DateTime target contributes only its time of day, so its date is ignored.
    /// </summary>
    private static bool CompareTimeWith(TimeSpan source, object target, bool ignoreMs)
        => target switch {
            DateTime d => CompareTicks(source.Ticks, d.TimeOfDay.Ticks, ignoreMs),
            TimeSpan t => CompareTicks(source.Ticks, t.Ticks, ignoreMs),
            string s => TimeSpan.TryParse(s, out var ts) && CompareTimeWith(source, ts, ignoreMs),
            _ => false
        };

    /// <summary>
    /// A TimeSpan on the other side is compared with this value's time of day only. A string that
    /// fails to parse gives false.
    /// </summary>
    private static bool CompareDateTimeWith(DateTime a, object o, bool ignoreMs) {
        if (o is null)
            return false;

        return o switch {
            DateTime d => CompareTicks(a.Ticks, d.Ticks, ignoreMs),
            TimeSpan ts => CompareTicks(a.TimeOfDay.Ticks, ts.Ticks, ignoreMs),
            string s => DateTime.TryParse(s, out var d2) && CompareTicks(a.Ticks, d2.Ticks, ignoreMs),
            _ => CompareTicks(a.Ticks, o.ToDateTimeSafe()?.Ticks ?? -1, ignoreMs),
        };
    }

    /// <summary>
    /// Ignoring fractional seconds means any gap under one second passes, not truncation:
    /// 10:00:00.9 and 10:00:01.1 differ by 0.2 s and match.
    /// </summary>
    private static bool CompareTicks(long a, long b, bool ignoreMs) {
        var delta = Math.Abs(a - b);
        return delta == 0
            || (ignoreMs && delta < TimeSpan.TicksPerSecond);
    }

    /// <summary>
    /// Both sides become DateTime values and only their ticks are compared, so a UTC instant from
    /// an offset is set directly against the other side's clock value.
    /// </summary>
    private static bool CompareDateTimeOffset(object sourceValue, object targetValue, ValueComparisonOptions opts) {
        var sourceDt = Normalize(sourceValue);
        var targetDt = Normalize(targetValue);

        return CompareDateTimeWith(sourceDt, targetDt, opts.IgnoreFractionalSeconds);

        static DateTime Normalize(object value)
            => value switch {
                DateTimeOffset dto => dto.UtcDateTime,
                DateTime dt => dt,
                TimeSpan ts => DateTime.SpecifyKind(DateTime.MinValue + ts, DateTimeKind.Utc),
                _ => Convert.ToDateTime(value)
            };
    }
    private static bool CompareFixedWidthStrings(string a, string b, bool ignoreNullCharacter) {
        var trimmedA = TransformString(a, ignoreNullCharacter);
        var trimmedB = TransformString(b, ignoreNullCharacter);
        return trimmedA == trimmedB;
    }

    /// <summary>
    /// A null-like target matches only an empty source string; anything else is turned into
    /// invariant-culture text first.
    /// </summary>
    private static bool CompareStringWith(string a, object b, bool ignoreNullCharacter)
        => b.IsDbNull()
        ? a == string.Empty
        : CompareFixedWidthStrings(a, Convert.ToString(b, System.Globalization.CultureInfo.InvariantCulture), ignoreNullCharacter);

    /// <summary>
    /// Trailing whitespace is dropped and CRLF becomes LF, so "ab  " matches "ab" and Windows line
    /// endings match Unix ones. Null characters are removed only when the option is set.
    /// </summary>
    private static string TransformString(string str, bool ignoreNullCharacter)
        => ignoreNullCharacter
            ? str.TrimEnd().Replace(Constants.CRLF, Constants.LF).Replace(Constants.NullChar, string.Empty)
            : str.TrimEnd().Replace(Constants.CRLF, Constants.LF);

}
