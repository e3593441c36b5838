/*
 * Engine-specific column type that only forwards its name and engine to TableColumn.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;



namespace MetaAdapter.Dbs.GuptaSqlBase;

#region Using directives

#endregion

public class GuptaSqlBaseColumn : TableColumn
{
	public GuptaSqlBaseColumn(string                    colName, IEngine engine) : base(colName, engine) { }
}
