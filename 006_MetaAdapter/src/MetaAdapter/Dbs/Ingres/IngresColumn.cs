/*
 * An Ingres column that adds nothing to TableColumn beyond its constructor.
 */
namespace MetaAdapter.Dbs.Ingres
{
	using Meta.Interfaces;
	using Meta.Model;

	public class IngresColumn : TableColumn
	{
		public IngresColumn(string colName, IEngine engine) : base(colName, engine) { }
	}
}
