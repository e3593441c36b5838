/*
 * Warehouse target: uses the shared Fabric mapping, whose Warehouse branches allow MAX types, and
 * leaves column names untouched.
 */

namespace Meta.Engines;

public class FabricWarehouseEngine : FabricEngine
{
	public FabricWarehouseEngine() { }

	public override EngineType Type => EngineType.FabricWarehouse;

	/// <summary>
	/// Column names are returned unchanged; every other kind, including a null metaType, has
	/// backslash, slash and tab replaced by underscores.
	/// </summary>
	protected override string SanitizedIdentifierText(string name, MetadataObjectType? metaType = null)
		=> metaType != MetadataObjectType.Column
			? name.Replace('\\', '_').Replace('/', '_').Replace('\t', '_')
			: name;
}
