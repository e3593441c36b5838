/*
 * Converts column data types from a source engine to a target engine. User rule text is parsed
 * into cast proxies, and one source pattern can expand into many concrete types through precision
 * or scale ranges. MapDataType uses the first proxy that applies, in load order, and otherwise
 * hands the type to the target engine's SanitizedDataType.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Util.Extensions;

public sealed class ColumnTypeMapper
{
    private readonly IEngine _source;
    private readonly IEngine _target;
    private readonly List<IDbCastProxy> _rules = [];

    public ColumnTypeMapper(IEngine source, IEngine target, string rules)
    {
        _source = source;
        _target = target;
        LoadRules(rules);
    }

    public void LoadRules(string rules)
    {
        // Clearing first makes each call replace the rules. Text without content leaves the list
        // empty, so every mapping then falls back to the engine.
        _rules.Clear();

        if (rules.HasContent())
        {
            // Each key is a source type text and each value its target type text; MakeEngineRules
            // expands both.
            foreach (var kvp in rules.ToInvariantDictionary())
            {
                _rules.AddRange(MakeEngineRules(kvp.Key, kvp.Value));
            }
        }
    }

    /// <summary>
    ///     Typically used for Sourcetype transformation.
    /// </summary>
    /// <returns></returns>
    private List<IDbCastProxy> MakeEngineRules(string sourceDataType, string targetDataType)
    {
        // sourceType : char 혹은 char(100)
        // targetType : varchar(100) 혹은 varchar
        // [CUBRID=>ORA]
        // BIT(8) = > "NUMBER(3, 0)"
        // BIT VARYING(8) = > "VARCHAR2(1)"

        if (sourceDataType.IsNullOrWhiteSpace() || targetDataType.IsNullOrWhiteSpace())
        {
            return [];
        }

        var ret = new List<IDbCastProxy>();

        // The source text may expand into many types, but only the first parsed target type is
        // used. Every source variant is therefore cast to the same target type, precision and
        // scale, and an empty target list produces no rules.
        List<ColumnDataType> sourceList = MakeTypes(_source, sourceDataType.ToLowerInvariant().Trim());
        var target = MakeTypes(_target, targetDataType).FirstOrDefault();
        if (target != null)
        {
            foreach (var source in sourceList)
            {
                if (source != null)
                {
                    var item = new IDbCastProxy(_target, source.ColumnType, target.ColumnType, source.Precision, target.Precision,
                        source.Scale, target.Scale);
                    ret.Add(item);
                }
            }
        }

        return ret;
    }

    private static List<ColumnDataType> MakeTypes(IEngine a, string typeInfo)
    {
        // Parse errors, such as a non-numeric bound reaching Convert.ToInt32, are caught and
        // logged, and whatever the list already holds is returned.
        var ret = new List<ColumnDataType>();
        try
        {
            var lowerTypeInfo = typeInfo.ToLowerInvariant().Trim();
            var column = MetaAdapter.Creator.NewColumn(a, TM.C);
            // Only text ending in ')' carries precision or scale; anything else is parsed whole as
            // a bare type name in the else branch.
            if (lowerTypeInfo.EndsWithSimple(')'))
            {
                // When EndsWithSimple matches TM.Byte or TM.Char, the text is kept as one piece,
                // so ParseTypeName sees it whole and no precision or scale is set here.
                var source = lowerTypeInfo.EndsWithSimple([TM.Byte, TM.Char]) 
                    ? new[] { lowerTypeInfo } 
                    : lowerTypeInfo.SplitSimple('(');
                column.ParseTypeName(source[0]);
                var dt = column.DataType;
                if (source.Length == 1)
                {
                    ret.Add(dt);
                }
                else
                {
                    var info = source[1].Replace(")", null);
                    if (info.ContainsSimple(','))
                    {
                        var infos = info.SplitSimple(',');
                        // More than one comma returns the list, which is still empty at this
                        // point.
                        if (infos.Length != 2)
                        {
                            return ret;
                        }

                        //this node could be single or double continuous type.
                        var infos1 = infos[0].SplitSimple(TM.Seperator);
                        var infos2 = infos[1].SplitSimple(TM.Seperator);

                        //there are two types of expressions, single type and double type.
                        //if infos1 's length is 1, exactly single type.
                        if (infos1.Length == 1)
                        {
                            // Example: decimal(10,2) sets Precision 10 and Scale 2 on the parsed
                            // type, and "max" on either side becomes -1.
                            var precision1 = infos[0];
                            var scale2 = infos[1];
                            dt.Precision = precision1 == @"max" ? -1 : Convert.ToInt32(precision1);
                            //if infos.length is 1, there is no more bracket (it is not double type)
                            if (infos2.Length == 1)
                            {
                                dt.Scale = scale2 == @"max" ? -1 : Convert.ToInt32(scale2);
                                ret.Add(dt);
                            }
                            else
                            {
                                //double type (p1, s1 to s2)
                                //double type (p1, p2 to s2)
                                InternalAddType(false, infos2, dt, ref ret);
                            }
                        }
                        else
                        {
                            // A precision part with two bounds yields one clone per precision,
                            // inclusive. Each clone gets the single scale or every scale in the
                            // scale range, so three precisions by two scales give six types. These
                            // precision bounds must be numeric.
                            var precision1 = Convert.ToInt32(infos1[0]);
                            var precision2 = Convert.ToInt32(infos1[1]);
                            for (var i = precision1; i <= precision2; i++)
                            {
                                var type = dt.Clone();
                                type.Precision = Convert.ToInt32(i);
                                if (infos2.Length == 1)
                                {
                                    type.Scale = infos2[0] == @"max" ? -1 : Convert.ToInt32(infos2[0]);
                                    ret.Add(type);
                                }
                                else
                                {
                                    InternalAddType(false, infos2, type, ref ret);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Without a comma the bracket holds only a precision. A single value sets
                        // it, so varchar(100) gives 100 and varchar(max) gives -1, while a
                        // two-bound value expands to one type per precision.
                        var infos1 = info.Split(TM.Seperator, StringSplitOptions.RemoveEmptyEntries);
                        if (infos1.Length == 1)
                        {
                            dt.Precision = info == @"max" ? -1 : Convert.ToInt32(info);
                            ret.Add(dt);
                        }
                        else
                        {
                            InternalAddType(true, infos1, dt, ref ret);
                        }
                    }
                }
            }
            else
            {
                column.ParseTypeName(lowerTypeInfo);
                ret.Add(column.DataType);
            }
        }
        catch (Exception e)
        {
            Util.Helper.DebugLog(e);
        }

        return ret;
    }

    /// <summary>
    /// Adds one clone of type for each whole number from the first to the second entry, inclusive.
    /// It sets Precision when isPrecison is true and Scale otherwise. Entries past the second are
    /// ignored, and a lower bound above the upper adds nothing.
    /// </summary>
    private static void InternalAddType(
        bool isPrecison,
        IReadOnlyList<string> infos1,
        ColumnDataType type,
        ref List<ColumnDataType> ret)
    {
        var precision = Convert.ToInt32(infos1[0]);
        var precision2 = Convert.ToInt32(infos1[1]);

        for (var i = precision; i <= precision2; i++)
        {
            var clone = type.Clone();
            var j = Convert.ToInt32(i);
            if (isPrecison)
            {
                clone.Precision = j;
            }
            else
            {
                clone.Scale = j;
            }

            ret.Add(clone);
        }
    }

    /// <summary>
    /// The first rule whose ApplyDataType accepts the column type produces the result. db and
    /// mapFor matter only for the engine fallback, which also receives the source engine type
    /// through DatabaseAttributes.
    /// </summary>
    public ColumnDataType MapDataType(ColumnDataType columnType, IDatabase db, ColumnType? mapFor)
    {
        foreach (var target in _rules)
        {
            if (target.ApplyDataType(columnType))
            {
                return target.ToNewDataType(columnType);
            }
        }
        
        //그냥 엔진 으로 변환
        return _target.SanitizedDataType(columnType, DatabaseAttributes.New(db, _source.Type, mapFor));
    }

    /// <summary>
    /// Uses the same ApplyDataType test as MapDataType, so true means MapDataType returns a rule
    /// result rather than the engine fallback.
    /// </summary>
    public bool HasRule(ColumnDataType dataType)
    {
        return _rules.Any(rule => rule.ApplyDataType(dataType));
    }

    /// <summary>
    /// Afterwards MapDataType always falls back to the target engine until LoadRules is called
    /// again.
    /// </summary>
    public void ClearRules()
    {
        _rules.Clear();
    }
}
