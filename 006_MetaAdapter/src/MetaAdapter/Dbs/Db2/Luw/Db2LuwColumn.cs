/*
 * Column type for Db2 LUW that uses the shared Db2 column DDL unchanged.
 */
using Meta.Interfaces;

namespace MetaAdapter.Dbs.Db2.Luw;

public class Db2LuwColumn : Db2Column
{
	public Db2LuwColumn(string colName, IEngine engine) : base(colName, engine)
	{
	}

}
