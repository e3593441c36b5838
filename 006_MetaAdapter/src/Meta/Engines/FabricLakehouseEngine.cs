/*
 * Lakehouse target: reuses the shared Fabric mapping, declares no schemas, no table creation and
 * no storage cleanup, cleans column names further, and narrows DECIMAL scale for Parquet storage.
 */
using Meta.FileStorage;
using Util;
using Util.Extensions;

namespace Meta.Engines;

public class FabricLakehouseEngine : FabricEngine
{
	public FabricLakehouseEngine() { }

	public override bool SupportsSchemas => false;
	public override bool CanCreateTables => false;
	public override bool CanCleanupStorage => false;

	public override EngineType Type => EngineType.FabricLakehouse;

	/// <summary>
	/// For columns only, semicolons and spaces also become underscores after the base replacements,
	/// so "unit price;net" becomes "unit_price_net"; other object kinds and a null metaType keep
	/// the base result.
	/// </summary>
	protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null)
	{
		var text = base.SanitizedIdentifierText(name, metaType);
		return metaType != MetadataObjectType.Column
			? text
			: text.Replace(';', '_').Replace(' ', '_');
	}

	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		// The base result, including any nested re-sanitizing, gets one more step: a Parquet
		// DECIMAL passes its scale to ScaleLimit with 27.
		ColumnDataType columnDataType = base.SanitizedDataType(dataType, attributes);
		if(attributes != null)
			switch(attributes.DataWarehouse?.StorageFormat, columnDataType.ColumnType)
			{
				case (StorageFormatType.Parquet, ColumnType.DECIMAL):
					columnDataType.ScaleLimit(27);
					break;
			}

		return columnDataType;
	}
}
