/*
 * Turns a user-supplied mapping text into an ordered list of source-to-target type rules and
 * answers lookups against that list. Parse splits the text into rules, ParseSingleRule splits each
 * rule into a source half and a target half, and ParseToDataType turns each half into one or more
 * DataTypeReference values, expanding any size range into one reference per value. Type names are
 * resolved through the static SqlDataTypes table. MapType then walks the rules in the order they
 * were parsed and applies the first one whose source matches. The rule list is the only shared
 * state, and each Parse given non-blank text replaces it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Util;
using Util.Extensions;

namespace Parser.TSQL.Base
{
    /// <summary>
    /// Handles parsing and applying custom type mapping from source DB type to target data type
    /// </summary>
    public class DataTypeMapper
    {
        // type mapping
        private readonly List<TypeMappingRule> _typeMappingList = new List<TypeMappingRule>();

        /// <summary>
        /// Parses custom mapping syntax.
        /// </summary>
        /// <param name="typeMap">type mapping</param>
        public void Parse(string typeMap)
        {
            // Blank input returns before the clear, so a previously loaded rule set stays in
            // force; any other input replaces the whole list.
            if (typeMap.IsNullOrWhiteSpace()) return;
            _typeMappingList.Clear();
            // Any of the four separators ends a rule, and empty pieces left by repeated separators
            // are dropped.
            var typeMapRules = typeMap.Split(new[] { StringResolver.GetString(-322508300), StringResolver.GetString(-322463929), StringResolver.GetString(-322508307), StringResolver.GetString(-322463873) }, StringSplitOptions.RemoveEmptyEntries);
            foreach (var typeMapRule in typeMapRules)
            {
                // One text rule can add several rules when its source side names a range of sizes.
                _typeMappingList.AddRange(ParseSingleRule(typeMapRule));
            }
        }

        private static List<TypeMappingRule> ParseSingleRule(string typeMapRule)
        {
            var typeMappingList = new List<TypeMappingRule>();
            // A rule must split into exactly two non-empty parts, source then target; any other
            // count contributes no rules.
            var types = typeMapRule.Split(StringResolver.GetString(-322463881).ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            if (types.Length != 2) return typeMappingList;

            // Errors such as a non-numeric size from Convert.ToInt32 are logged and this rule
            // yields an empty list, so one bad rule does not stop the others from loading.
            try
            {
                var dbType = ParseToDataType(types[0]);
                // Only the first target reference is used; a target that parses to nothing makes
                // First throw, and the catch below absorbs it.
                var targetType = ParseToDataType(types[1]).First();
                if (dbType == null || targetType == null)
                {
                    return typeMappingList;
                }

                // Every expanded source reference is paired with the same target reference object.
                foreach (var type in dbType)
                {
                    var tMap = new TypeMappingRule(type, targetType);
                    typeMappingList.Add(tMap);
                }
            }
            catch (Exception e)
            {
                e.DebugLog(null, StringResolver.GetString(-322463889));
            }

            return typeMappingList;
        }

        /// <summary>
        /// Returns an empty list for a blank or unknown type name, a single reference for a plain
        /// or fixed-size type, and one reference per value when a size is given as a range.
        /// </summary>
        private static IEnumerable<DataTypeReference> ParseToDataType(string stringType)
        {
            var storedType = new List<DataTypeReference>();
            // Lower-casing here and upper-casing in FindSqlDataType make the name lookup
            // independent of the case the user typed.
            var dataStr = stringType.ToLowerInvariant().Trim();
            if (string.IsNullOrEmpty(dataStr)) return storedType;

            /* Scenario 1, bigint | decimal | bit | Int */
            if (!dataStr.EndsWith(StringResolver.GetString(-322502800)))
            {
                // Text without the size suffix is taken whole as the type name, so an unknown name
                // yields an empty list rather than an error.
                var typeName1 = MapSqlDataTypeString(dataStr);
                if (typeName1 == null)
                    return storedType;
                storedType.Add(DataTypeReference.Create(typeName1.GetDataType()));
                return storedType;
            }

            /* Scenario 2:
             *  decimal(2)
             *  decimal(3,2)
             *  nvarchar(50)
                numeric(35, 10)
                */
            var actorStr = dataStr.EndsWith(StringResolver.GetString(-322464097)) ? new[] { dataStr } : dataStr.Split(StringResolver.GetString(-322502792).ToCharArray());
            // Text ending with the second suffix is kept whole and looked up as one name, which
            // then reaches the size-less branch below; other text is split into a name piece and a
            // size piece.
            var actor = MapSqlDataTypeString(actorStr[0]);
            if (actor == null) return storedType;

            if (actorStr.Length != 1)
            {
                // The closing suffix is stripped so the size piece holds only numbers, ranges or
                // the marker token that maps to -1.
                var typePrecision = actorStr[1].Replace(StringResolver.GetString(-322502800), string.Empty);
                // A separator inside the size piece means both precision and scale are given.
                if (typePrecision.Contains(StringResolver.GetString(-322508515)))
                {
                    /* scenario 2: body part when a single type has 2 optional value(precision and scale)
                       like decimal(35,10) or decimal(35,*) 
                       scale and precision are combined in 1 string, need to split*/
                    var sps = typePrecision.Split(StringResolver.GetString(-322508515).ToCharArray());
                    // More than one separator leaves the rule unusable, and no references are
                    // returned.
                    if (sps.Length != 2) return storedType;

                    // Each side may itself be a range: one piece means a single value, two pieces
                    // mean a low and a high bound.
                    var bp = sps[0].Split(StringResolver.GetString(-322464109), StringSplitOptions.RemoveEmptyEntries);
                    var mp = sps[1].Split(StringResolver.GetString(-322464109), StringSplitOptions.RemoveEmptyEntries);
                    if (bp.Length == 1)
                    {
                        var pricision = sps[0];
                        var scale = sps[1];
                        // The marker token becomes -1; any other text must parse as an integer, or
                        // Convert throws and the caller's catch drops the rule.
                        var ip = pricision == StringResolver.GetString(-322505900) ? -1 : Convert.ToInt32(pricision);
                        if (mp.Length == 1)
                        {
                            // A fixed precision with a fixed scale gives exactly one reference.
                            var iscale = scale == StringResolver.GetString(-322505900) ? -1 : Convert.ToInt32(scale);
                            storedType.Add(DataTypeReference.Create(actor.GetDataType(), NumericLiteral.FromValue(ip), NumericLiteral.FromValue(iscale)));
                            return storedType;
                        }

                        // A fixed precision with a scale range varies the second child; precision
                        // 10 with scale 2 to 4 gives three references, with scales 2, 3 and 4.
                        var dataTypePair = DataTypeReference.Create(actor.GetDataType(), NumericLiteral.FromValue(ip), null);
                        NestedLoopThroughDataType(false, mp, dataTypePair, ref storedType);
                        return storedType;
                    }

                    // A precision range is walked from low to high inclusive, so nothing is added
                    // when low exceeds high; both bounds must be plain integers here, and any
                    // pieces after the second are ignored.
                    var bottom = Convert.ToInt32(bp[0]);
                    var max = Convert.ToInt32(bp[1]);
                    for (var i = bottom; i <= max; i++)
                    {
                        var bi = Convert.ToInt32(i);
                        // With a fixed scale each precision gets one reference; with a scale range
                        // every pair is produced, so precision 5 to 6 with scale 1 to 2 yields
                        // four references.
                        if (mp.Length == 1)
                        {
                            var iScale = mp[0] == StringResolver.GetString(-322505900) ? -1 : Convert.ToInt32(mp[0]);
                            storedType.Add(DataTypeReference.Create(actor.GetDataType(), NumericLiteral.FromValue(bi), NumericLiteral.FromValue(iScale)));
                            continue;
                        }

                        NestedLoopThroughDataType(false, mp, DataTypeReference.Create(actor.GetDataType(), NumericLiteral.FromValue(bi), null), ref storedType);
                    }
                    return storedType;
                }

                /* ex a single data_type with 1 optional value (precision or length) like nvarchar(50) */
                var mpLast = typePrecision.Split(StringResolver.GetString(-322464109), StringSplitOptions.RemoveEmptyEntries);
                // Without a precision/scale separator the size is a single length or precision,
                // given either as one value or as a range.
                if (mpLast.Length == 1)
                {
                    // For example, nvarchar(50) gives one reference with first child 50 and no
                    // second child.
                    var iPrecision = typePrecision == StringResolver.GetString(-322505900) ? -1 : Convert.ToInt32(typePrecision);
                    storedType.Add(DataTypeReference.Create(actor.GetDataType(), NumericLiteral.FromValue(iPrecision), null));
                    return storedType;
                }
                // A length range fills the first child, with one reference per value.
                NestedLoopThroughDataType(true, mpLast, DataTypeReference.Create(actor.GetDataType()), ref storedType);
                return storedType;
            }

            // A name with no size part gives a bare reference, and Matches treats it as matching
            // every size of that type because both of its children are null.
            storedType.Add(DataTypeReference.Create(actor.GetDataType()));
            return storedType;
        }


        /// <summary>
        /// Maps a data_type through the first mapping rule it matches
        /// </summary>
        /// <param name="sourceType">source datatype</param>
        /// <param name="targetType">target datatype</param>
        internal DataTypeReference? MapType(DataTypeReference sourceType, DataTypeReference targetType)
        {
            // Rules are tried in parse order and the first match wins; null means no rule matched.
            foreach (var mappingItem in _typeMappingList)
            {
                if (!mappingItem.Matches(sourceType)) continue;
                // The rule returns its target reference, with any precision or scale the target
                // leaves null taken from the source.
                return mappingItem.Apply(sourceType);
            }
            return null;
        }

        private bool HasTypeInMappingRule(DataTypeReference dataTypeRef)
        {
            return _typeMappingList.Any(dt => dt.Matches(dataTypeRef));
        }

        private static DataTypeEntry MapSqlDataTypeString(string str)
        {
            if (str == null)
                return null;
            
            return FindSqlDataType(str);
        }

        private static DataTypeEntry FindSqlDataType(string str)
        {
            if (string.IsNullOrEmpty(str))
                return null;

            var upperName = str.ToUpperInvariant();
            // A linear search over the fixed table returns the first entry whose SQL name matches
            // the upper-cased text, or null when none does.
            return SqlDataTypes.FirstOrDefault(sqlDataType => sqlDataType.GetSqlName().EqualsSimple(upperName));
        }

        /// <summary>
        /// Appends one copy of actor for each integer from mp[0] to mp[1] inclusive, writing the
        /// loop value into the first child when icp is true and into the second child otherwise;
        /// the other child is carried over from actor.
        /// </summary>
        private static void NestedLoopThroughDataType(bool icp, IReadOnlyList<string> mp, DataTypeReference actor, ref List<DataTypeReference> storedType)
        {
            var bottom = Convert.ToInt32(mp[0]);
            var max = Convert.ToInt32(mp[1]);
            for (var i = bottom; i <= max; i++)
            {
                var bi = Convert.ToInt32(i);
                // A new reference is built on each pass so that the added entries do not share the
                // child that is overwritten.
                var dataTypePair = DataTypeReference.Create(actor.GetDataType(), actor.FirstChild, actor.SecondChild);
                if (icp)
                {
                    dataTypePair.FirstChild = NumericLiteral.FromValue(bi);
                }
                else
                {
                    dataTypePair.SecondChild = NumericLiteral.FromValue(bi);
                }
                storedType.Add(dataTypePair);
            }
        }

        // internal mapping list that holds user defined mapping source->target type
        internal sealed class TypeMappingRule
        {
            private DataTypeReference _sourceDt;
            private DataTypeReference _targetDt;
            /// <summary>
            /// _s and _t hold the same references as _sourceDt and _targetDt, and they are what
            /// GetSource and GetTarget return.
            /// </summary>
            private readonly DataTypeReference _s;
            private readonly DataTypeReference _t;
            public TypeMappingRule(DataTypeReference sourceType, DataTypeReference targetType)
            {
                _sourceDt = sourceType;
                _targetDt = targetType;
                _s = _sourceDt;
                _t = _targetDt;
            }

            internal DataTypeReference GetSource() { return _s; }
            internal DataTypeReference GetTarget() { return _t; }

            private bool HasPrecision()
            {
                return _sourceDt.FirstChild != null;
            }

            private bool HasScale()
            {
                return _sourceDt.SecondChild != null;
            }

            /// <summary>
            /// A rule matches when the data types are equal and, for each of precision and scale
            /// that the rule itself fixes, the literal names are equal too; a rule for decimal(10)
            /// matches decimal(10,2) and decimal(10,4) but not decimal(12,2), and a bare decimal
            /// rule matches every decimal.
            /// </summary>
            internal bool Matches(DataTypeReference dt)
            {
                if (_sourceDt.GetDataType() != dt.GetDataType()) return false;

                /* in the case that source type has extra precision/scale,
                 * ex. data_type in source is datetime2 and mapping rule is datetime2(4), datetime2(5)
                 * this data_type should not match with datetime2 or datetime2(2)
                 */
                if (HasPrecision())
                {
                    // Sizes are compared by literal name text, so both sides must render the value
                    // the same way.
                    if (_sourceDt.FirstChild?.GetName() != dt.FirstChild?.GetName()) return false;
                }
                if (HasScale())
                {
                    if (_sourceDt.SecondChild?.GetName() != dt.SecondChild?.GetName()) return false;
                }
                return true;
            }

            internal DataTypeReference Apply(DataTypeReference dt)
            {
                // A type that does not match is returned unchanged.
                if (!Matches(dt)) return dt;
                var result = DataTypeReference.Create(_targetDt.GetDataType(), _targetDt.FirstChild, _targetDt.SecondChild);
                // Sizes fixed on the target take precedence, and the source fills only the gaps; a
                // bare varchar target applied to nvarchar(50) gives varchar with length 50.
                result.FirstChild = _targetDt.FirstChild ?? dt.FirstChild;
                result.SecondChild = _targetDt.SecondChild ?? dt.SecondChild;
                return result;
            }
        }


        /// <summary>
        /// Read-only row of the lookup table, pairing a DataType with its SQL name and its size
        /// format.
        /// </summary>
        private sealed class DataTypeEntry
        {
            private readonly DataType _t;
            private readonly string _s;
            private readonly DataTypeSizeFormat _f;
            public DataTypeEntry(DataType dataType, string sqlName, DataTypeSizeFormat sizeFormat)
            {
                _t = dataType;
                _s = sqlName;
                _f = sizeFormat;
            }

            internal DataType GetDataType() { return _t; }
            internal string GetSqlName() { return _s; }
            internal DataTypeSizeFormat GetSizeFormat() { return _f; }
        }

        /// <summary>
        /// Searched in order by FindSqlDataType. The size format column records whether a type
        /// takes no size, a precision, or both precision and scale.
        /// </summary>
        private static readonly DataTypeEntry[] SqlDataTypes = {
            // type, SQL name, size format
            new DataTypeEntry(DataType.Invalid, StringResolver.GetString(-322508117), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.BigInt, StringResolver.GetString(-322464508), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Binary, StringResolver.GetString(-322464455), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Bit, StringResolver.GetString(-322464470), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Char, StringResolver.GetString(-322464480), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Cursor, StringResolver.GetString(-322507498), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Date, StringResolver.GetString(-322464425), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.DateTime, StringResolver.GetString(-322464438), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.DateTime2, StringResolver.GetString(-322464387), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.DateTimeOffset, StringResolver.GetString(-322464403), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Decimal, StringResolver.GetString(-322464618), DataTypeSizeFormat.PrecisionScale),
            new DataTypeEntry(DataType.Float, StringResolver.GetString(-322464632), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Geography, StringResolver.GetString(-322464580), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Geometry, StringResolver.GetString(-322464596), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.HierarchyId, StringResolver.GetString(-322464545), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Image, StringResolver.GetString(-322464563), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Int, StringResolver.GetString(-322464575), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Money, StringResolver.GetString(-322464521), DataTypeSizeFormat.PrecisionScale),
            new DataTypeEntry(DataType.NChar, StringResolver.GetString(-322464533), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.NText, StringResolver.GetString(-322464737), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Numeric, StringResolver.GetString(-322464749), DataTypeSizeFormat.PrecisionScale),
            new DataTypeEntry(DataType.NVarchar, StringResolver.GetString(-322464763), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.NVarcharMax, StringResolver.GetString(-322464716), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Real, StringResolver.GetString(-322464734), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.RowVersion, StringResolver.GetString(-322464679), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.SmallDateTime, StringResolver.GetString(-322464698), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.SmallInt, StringResolver.GetString(-322464654), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.SmallMoney, StringResolver.GetString(-322464667), DataTypeSizeFormat.PrecisionScale),
            new DataTypeEntry(DataType.SqlVariant, StringResolver.GetString(-322463854), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.SysName, StringResolver.GetString(-322463869), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Table, StringResolver.GetString(-322508067), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.Text, StringResolver.GetString(-322463819), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Time, StringResolver.GetString(-322463832), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.TimeStampRowId, StringResolver.GetString(-322463777), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.TinyInt, StringResolver.GetString(-322463800), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.UniqueIdentifier, StringResolver.GetString(-322463750), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.UserDefined, StringResolver.GetString(-322463771), DataTypeSizeFormat.Standalone),
            new DataTypeEntry(DataType.VarBinary, StringResolver.GetString(-322463981), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.VarBinaryMax, StringResolver.GetString(-322463997), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Varchar, StringResolver.GetString(-322463954), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.VarcharMax, StringResolver.GetString(-322463968), DataTypeSizeFormat.Precision),
            new DataTypeEntry(DataType.Xml, StringResolver.GetString(-322463919), DataTypeSizeFormat.Standalone)
        };
    }
}
