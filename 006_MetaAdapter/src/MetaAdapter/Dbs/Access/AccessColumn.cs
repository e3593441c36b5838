/*
 * Column type for Access that adds an Ordinal and builds its own column-definition fragment for
 * table DDL.
 */
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Access;

public class AccessColumn(string colName, IEngine engine) : TableColumn(colName, engine)
{
	public int Ordinal { get; set; }

	public override string Ddl(IDatabase db, bool transformDefault) 
	{
		StringBuilder ddl = new();

		ddl.Append(StringResolver.GetString(1332330378));
		ddl.Append(db.Expanded(Name));
		ddl.Append(StringResolver.GetString(1332331628));
		// Incrementing columns get a fixed type string. DATETIME2_mssql, which AccessDatabase sets
		// for one file version, gets a second fixed string. Every other type uses
		// DataType.ToString().
		string type = Incrementing ? StringResolver.GetString(1332320875) : DataType.ColumnType == ColumnType.DATETIME2_mssql ? StringResolver.GetString(1332275636) : DataType.ToString();
		ddl.Append(type);
		ddl.Append(NotNull ? StringResolver.GetString(1332257752) : StringResolver.GetString(1332257732));
		// The default clause is added only when HasDefault allows one for this engine and column
		// type.
		if(HasDefault(Engine, DataType.ColumnType))
		{
		  ddl.Append(DefaultClause(db, transformDefault));
		}

		return ddl.ToString();
	}
}
