/*
 * Sorts OmniType values into fixed families held in static immutable sets and answers membership
 * questions through extension methods, each a single set lookup. The families overlap, so one type
 * can pass several checks; VarChar, for instance, is in both the text set and the fixed-width set.
 * GetTypeDefaultValue builds on two of these checks to choose a literal expression for number and
 * text types.
 */
using System;
using System.Collections.Immutable;
using System.Linq;
using Parser.Base;
using Parser.Omni.Ast;
using Util;

namespace Parser.Omni.Extensions
{
    public static class DataTypeExtensions
    {
        private static readonly ImmutableHashSet<OmniType> numberIntegralTypes = [
                OmniType.Int8,
                OmniType.Int16,
                OmniType.Int32,
                OmniType.Int64,
                OmniType.Int128
            ];

        private static readonly ImmutableHashSet<OmniType> numberFractionalTypes = [
                OmniType.Float32,
                OmniType.Float64,
#pragma warning disable S1244
                OmniType.Float128,
#pragma warning restore S1244
                OmniType.Decimal128,
                OmniType.Decimal256,
                OmniType.Decimal
            ];

        /// <summary>
        /// Built as the union of the two sets above, so a type added to either also counts as a
        /// number. It must stay below both because static field initializers run top to bottom, and
        /// from an earlier position it would read them while they are still null.
        /// </summary>
        private static readonly ImmutableHashSet<OmniType> numberTypes =
            numberIntegralTypes.Union(numberFractionalTypes).ToImmutableHashSet();

        private static readonly ImmutableHashSet<OmniType> textMultiByteTypes = [
                OmniType.NChar,
                OmniType.NVarChar,
                OmniType.NText,
            ];

        /// <summary>
        /// The multi-byte set is spread in first, so every multi-byte type also counts as text.
        /// </summary>
        private static readonly ImmutableHashSet<OmniType> textTypes =
            [
                ..textMultiByteTypes,
                OmniType.Character,
                OmniType.VarChar,
                OmniType.Text,
                OmniType.LongVarchar,
            ];

        private static readonly ImmutableHashSet<OmniType> textFixedWidthTypes = [
                OmniType.VarChar,
                OmniType.NVarChar,
                OmniType.Character,
                OmniType.NChar,
            ];

        private static readonly ImmutableHashSet<OmniType> dateTypes = [
                OmniType.Date,
                OmniType.Date32,
            ];

        private static readonly ImmutableHashSet<OmniType> timeTypes = [
                OmniType.Time,
                OmniType.Time64,
                OmniType.TimeTz,
            ];

        private static readonly ImmutableHashSet<OmniType> timestampTypes = [
                OmniType.Timestamp,
                OmniType.TimestampTz,
                OmniType.Timestamp_ns,
                OmniType.Timestamp_us,
                OmniType.Timestamp_ms,
                OmniType.Timestamp_s,
            ];

        /// <summary>
        /// The same ordering rule as numberTypes applies here. IsDateTime is true for any date,
        /// time or timestamp member, while IsDate and IsTime check only their own narrower sets.
        /// </summary>
        private static readonly ImmutableHashSet<OmniType> dateTimeTypes =
            dateTypes.Union(timeTypes).Union(timestampTypes).ToImmutableHashSet();

        private static readonly ImmutableHashSet<OmniType> geoTypes = [
                OmniType.Point,
                OmniType.Polygon,
                OmniType.Geometry,
            ];

        private static readonly ImmutableHashSet<OmniType> binaryOrBlobTypes = [
                OmniType.Binary,
                OmniType.VarBinary,
                OmniType.LongBlob,
                OmniType.Blob,
                OmniType.TinyBlob,
            ];

        /// <summary>
        /// Blob is in this set and in binaryOrBlobTypes, so it passes both IsLargeObject and
        /// IsBinaryOrBlob.
        /// </summary>
        private static readonly ImmutableHashSet<OmniType> largeObjectTypes = [
                OmniType.Blob 
            ];

        public static bool IsNumberIntegral(this OmniType type) =>
            numberIntegralTypes.Contains(type);

        public static bool IsNumberFractional(this OmniType type) =>
            numberFractionalTypes.Contains(type);

        public static bool IsNumber(this OmniType type)=>
            numberTypes.Contains(type);

        public static bool IsText(this OmniType type) =>
            textTypes.Contains(type);

        public static bool IsTextMultiByte(this OmniType type) =>
            textMultiByteTypes.Contains(type);

        public static bool IsTextFixedWidth(this OmniType type) =>
            textFixedWidthTypes.Contains(type);

        public static bool IsDate(this OmniType type) =>
            dateTypes.Contains(type);

        public static bool IsTime(this OmniType type) =>
            timeTypes.Contains(type);

        public static bool IsDateTime(this OmniType type) =>
            dateTimeTypes.Contains(type);

        public static bool IsGeo(this OmniType type) =>
            geoTypes.Contains(type);

        public static bool IsBinaryOrBlob(this OmniType type) =>
            binaryOrBlobTypes.Contains(type);

        public static bool IsLargeObject(this OmniType type) =>
            largeObjectTypes.Contains(type);

        /// <summary>
        /// Xml has no set of its own, so this check is a direct comparison.
        /// </summary>
        public static bool IsXml(this OmniType type) =>
            type == OmniType.Xml;

        /// <summary>
        /// Returns a new literal node chosen by family. Every number, integral or fractional, gets
        /// the integer literal 0, so Float64 and Decimal also yield IntegerLiteral 0.
        /// </summary>
        public static Expression GetTypeDefaultValue(this OmniType type)
        {
            // Numbers are tested before text, but the two sets share no member, so the order does
            // not change the result.
            if (type.IsNumber())
                return IntegerLiteral.Build(0);
            else if (type.IsText())
                return new StringLiteral("", TextRange.Empty);

            // Dates, times, binary, geo, Xml and every other type end here, so callers must either
            // ask only for number or text types or handle TranspilationNotImplementedException.
            throw new TranspilationNotImplementedException("Default value for type");
        }
    }
}
