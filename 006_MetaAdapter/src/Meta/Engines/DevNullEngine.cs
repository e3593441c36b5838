/*
 * A target that keeps the base type mapping and escapes nothing; it only clears the sizes of
 * integral types, so their columns carry no length or precision.
 */
using Meta.Extensions;

namespace Meta.Engines;

public class DevNullEngine : BaseEngine
{
    public DevNullEngine() {}
    public override bool SupportsSchemas => true;
    public override char OpeningDelimiter => '"';
    public override char ClosingDelimiter => '"';
    public override int MaxIdentifierLength => 255;
    /// <summary>
    /// Names come back exactly as given, with no quote doubling.
    /// </summary>
    public override string Escape(string value) => value;
    public override EngineType Type => EngineType.DevNull;
    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null)
    {
        ColumnDataType newType = base.SanitizedDataType(dataType, attributes);
        if (newType.ColumnType.IsNumberIntegral())
            newType.ClearSizes();
        return newType;
    }
}
