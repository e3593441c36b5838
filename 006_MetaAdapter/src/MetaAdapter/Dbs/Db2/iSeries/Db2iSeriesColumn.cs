/*
 * Column type for Db2 on iSeries that uses the shared Db2 column DDL unchanged.
 */
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Db2.iSeries;

public class Db2iSeriesColumn : Db2Column
{
	public Db2iSeriesColumn(string colName, IEngine engine) : base(colName, engine)
	{
	}
}
