/*
 * Defines an engine that keeps the base type mapping, quotes identifiers with quotation marks on
 * both sides, supports schemas and comment creation, and limits identifiers to 63 characters.
 */
using System;
using Meta.Extensions;

namespace Meta.Engines;

public class VirtualSeedingEngine : BaseEngine
{
	public VirtualSeedingEngine()
		: base()
	{
	}

	public override bool SupportsSchemas { get => true; }
    public override char OpeningDelimiter => (char)QuotationMark;
    public override char ClosingDelimiter => (char)QuotationMark;
    public override int MaxIdentifierLength => 63;
    public override bool SupportsCommentsCreation => true;

    public override EngineType Type => EngineType.VirtualSeeding;

    public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
        var result = base.SanitizedDataType(dataType, attributes);
        
        // After the base mapping, integral number types lose any size; for example, I4 with
        // precision 10 becomes a plain I4.
        if (result.ColumnType.IsNumberIntegral())
	        result.ClearSizes();

        return result;
	}
}
