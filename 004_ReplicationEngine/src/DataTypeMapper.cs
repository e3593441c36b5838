/*
 * Turns rule text that pairs source types with target types into ColumnTypeMapper objects, then
 * uses those rules to choose target column types. LoadMappings reads the pairs. ParseMapping
 * parses each side of a pair against its own engine, and ParseDataTypes expands precision or scale
 * ranges so that one rule can yield many mappers. GetTargetDataType and HasMapping scan the
 * resulting list in load order, and when no rule matches, the target engine's SanitizedDataType
 * decides.
 */
using Meta;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter;
using ReplicationEngine;
using Util;
using Util.Extensions;

public sealed class DataTypeMapper
{
    private readonly IEngine _sourceEngine;
    private readonly IEngine _targetEngine;
    /// <summary>
    /// Rules are kept in load order and the first entry whose Matches returns true wins, so an
    /// earlier rule shadows a later one for the same source type.
    /// </summary>
    private readonly List<ColumnTypeMapper> _mappings = new List<ColumnTypeMapper>();
    public DataTypeMapper(IEngine sourceEngine, IEngine targetEngine, string mappings)
    {
        _sourceEngine = sourceEngine;
        _targetEngine = targetEngine;
        LoadMappings(mappings);
    }
    public void LoadMappings(string mappings)
    {
        // Clearing first makes each call a full replacement. Text with no content leaves no rules,
        // so every type then falls back to the target engine.
        _mappings.Clear();
        if (mappings.HasContent())
        {
            foreach (KeyValuePair<string, string> item in Meta.Helper.ToInvariantDictionary(mappings, true))
            {
                _mappings.AddRange(ParseMapping(item.Key, item.Value));
            }
        }
    }
    /// <summary>
    /// Returns an empty list when either side is blank or when the target text parses to nothing.
    /// Only the first parsed target type is used, and each non-null expanded source type gets its
    /// own mapper that shares that target.
    /// </summary>
    private List<ColumnTypeMapper> ParseMapping(string sourceType, string targetType)
    {
        if (sourceType.IsNullOrWhiteSpace() || targetType.IsNullOrWhiteSpace())
        {
            return new List<ColumnTypeMapper>();
        }
        List<ColumnTypeMapper> list = new List<ColumnTypeMapper>();
        List<ColumnDataType> sourceDataTypes = ParseDataTypes(_sourceEngine, sourceType);
        ColumnDataType columnDataType = ParseDataTypes(_targetEngine, targetType).FirstOrDefault();
        if (columnDataType != null)
        {
            foreach (ColumnDataType item in sourceDataTypes)
            {
                if (item != null)
                {
                    ColumnTypeMapper mapper = new ColumnTypeMapper(_targetEngine, item.ColumnType, columnDataType.ColumnType, item.Precision, columnDataType.Precision, item.Scale, columnDataType.Scale);
                    list.Add(mapper);
                }
            }
        }
        return list;
    }
    /// <summary>
    /// Any exception, such as a non-numeric bound in Convert.ToInt32, is logged, and the types
    /// added before it are still returned.
    /// </summary>
    private static List<ColumnDataType> ParseDataTypes(IEngine engine, string typeText)
    {
        List<ColumnDataType> result = new List<ColumnDataType>();
        // Adds one clone for each value from bounds[0] to bounds[1] inclusive, setting either
        // precision or scale. Bounds 10 and 12 give three clones, and a second bound smaller than
        // the first gives none.
        void AddRangeOfTypes(bool setPrecision, IReadOnlyList<string> bounds, ColumnDataType template)
        {
            int from = Convert.ToInt32(bounds[0]);
            int to = Convert.ToInt32(bounds[1]);
            for (int value = from; value <= to; value++)
            {
                ColumnDataType copy = template.Clone();
                if (setPrecision)
                {
                    copy.Precision = value;
                }
                else
                {
                    copy.Scale = value;
                }
                result.Add(copy);
            }
        }
        try
        {
            string text = typeText.ToLowerInvariant().Trim();
            TableColumn column = Creator.NewColumn(engine, ResourceStrings.GetString(-1948799972));
            if (!text.EndsWithSimple(')'))
            {
                column.ParseTypeName(text);
                result.Add(column.DataType);
            }
            else
            {
                // Text that ends with this resource-defined suffix stays whole and is parsed as a
                // plain name. Any other text is split at '(' into a name and its arguments.
                string[] parts = text.EndsWithSimple(ResourceStrings.GetString(-1948799984)) ? new string[] { text } : text.SplitSimple('(');
                column.ParseTypeName(parts[0]);
                ColumnDataType dataType = column.DataType;
                if (parts.Length == 1)
                {
                    result.Add(dataType);
                }
                else
                {
                    string arguments = parts[1].Replace(ResourceStrings.GetString(-1948807411), null);
                    if (arguments.ContainsSimple(new char[] { ',' }))
                    {
                        string[] values = arguments.SplitSimple(',');
                        // Anything other than exactly two comma-separated arguments returns the
                        // list, which is still empty at this point.
                        if (values.Length != 2)
                        {
                            return result;
                        }
                        string[] precisionRange = values[0].SplitSimple(ResourceStrings.GetString(-1948799996));
                        string[] scaleRange = values[1].SplitSimple(ResourceStrings.GetString(-1948799996));
                        // A single precision value is set on the parsed type itself. The
                        // resource-defined token maps to -1 here, and also for every scale below.
                        if (precisionRange.Length == 1)
                        {
                            string precisionText = values[0];
                            string scaleText = values[1];
                            dataType.Precision = precisionText == ResourceStrings.GetString(-1948810383) ? -1 : Convert.ToInt32(precisionText);
                            if (scaleRange.Length == 1)
                            {
                                dataType.Scale = scaleText == ResourceStrings.GetString(-1948810383) ? -1 : Convert.ToInt32(scaleText);
                                result.Add(dataType);
                            }
                            else
                            {
                                AddRangeOfTypes(false, scaleRange, dataType);
                            }
                        }
                        else
                        {
                            // A precision range gives one clone for each precision, each paired
                            // with the single scale or expanded over the scale range. Precision 10
                            // to 12 with scales 0 to 1 gives six types.
                            int fromPrecision = Convert.ToInt32(precisionRange[0]);
                            int toPrecision = Convert.ToInt32(precisionRange[1]);
                            for (int precision = fromPrecision; precision <= toPrecision; precision++)
                            {
                                ColumnDataType copy = dataType.Clone();
                                copy.Precision = precision;
                                if (scaleRange.Length == 1)
                                {
                                    copy.Scale = scaleRange[0] == ResourceStrings.GetString(-1948810383) ? -1 : Convert.ToInt32(scaleRange[0]);
                                    result.Add(copy);
                                }
                                else
                                {
                                    AddRangeOfTypes(false, scaleRange, copy);
                                }
                            }
                        }
                    }
                    else
                    {
                        // Without a comma, only precision is given: one value, the -1 token, or a
                        // range split with empty pieces dropped.
                        string[] range = arguments.Split(ResourceStrings.GetString(-1948799996), StringSplitOptions.RemoveEmptyEntries);
                        if (range.Length == 1)
                        {
                            dataType.Precision = arguments == ResourceStrings.GetString(-1948810383) ? -1 : Convert.ToInt32(arguments);
                            result.Add(dataType);
                        }
                        else
                        {
                            AddRangeOfTypes(true, range, dataType);
                        }
                    }
                }
            }
        }
        catch (Exception ex)
        {
            Util.Helper.DebugLog(ex, null, ResourceStrings.GetString(-1948799939));
        }
        return result;
    }
    /// <summary>
    /// When no rule matches, the target engine sanitizes the unchanged type using attributes built
    /// from the database, the source engine's type and the optional column type.
    /// </summary>
    public ColumnDataType GetTargetDataType(ColumnDataType dataType, IDatabase database, ColumnType? columnType)
    {
        foreach (ColumnTypeMapper item in _mappings)
        {
            if (item.Matches(dataType))
            {
                return item.Convert(dataType);
            }
        }
        DatabaseAttributes attrs = DatabaseAttributes.New(database, _sourceEngine.Type, columnType);
        return _targetEngine.SanitizedDataType(dataType, attrs);
    }
    /// <summary>
    /// Uses the same Matches test as GetTargetDataType, so true means that method will not use the
    /// engine fallback.
    /// </summary>
    public bool HasMapping(ColumnDataType dataType)
    {
        return _mappings.Any((ColumnTypeMapper mapper) => mapper.Matches(dataType));
    }
    public void ClearMappings()
    {
        _mappings.Clear();
    }
}
