/*
 * Mirrored target: uses the shared Fabric mapping with schemas enabled and no table creation or
 * storage cleanup, and narrows DECIMAL scale for Parquet storage.
 */
using Meta.FileStorage;
using Util.Extensions;

namespace Meta.Engines;

public class FabricMirroredEngine : FabricEngine
{
	public FabricMirroredEngine() { }

	public override bool SupportsSchemas => true;
	public override bool CanCreateTables => false;
	public override bool CanCleanupStorage => false;

	public override EngineType Type => EngineType.FabricMirrored;

	public override ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes attributes = null)
	{
		// After the base mapping, a Parquet DECIMAL passes its scale to ScaleLimit with 27; null
		// attributes or other formats return the base result unchanged.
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
