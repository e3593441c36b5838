using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.VerticaOdbc
{
	/// <summary>
	/// Represents a table column of a Vertica database reached over ODBC.
	/// </summary>
	public class VerticaOdbcColumn : TableColumn
	{
		/// <summary>Initializes a new instance of the VerticaOdbcColumn class.</summary>
		public VerticaOdbcColumn(string colName, IEngine engine)
			: base(colName, engine)
		{
		}
	}
}
