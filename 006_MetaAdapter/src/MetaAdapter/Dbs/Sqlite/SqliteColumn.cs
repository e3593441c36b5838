/*
 * Builds a SQLite column definition line for CREATE TABLE: a tab, the expanded name, the
 * upper-cased type and an explicit NULL or NOT NULL.
 */
using Meta;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using System.Text;

namespace MetaAdapter.Dbs.Sqlite {
	public class SqliteColumn(string colName, IEngine engine) : TableColumn(colName, engine)
    {
	    public override string Ddl(IDatabase db, bool transformDefault) {
		    StringBuilder o = new();
		    o.Append('\t');
		    o.Append(db.Expanded(Name));
		    o.Append(' ');
		    o.Append(DataType.ToString().ToUpperInvariant());
		    o.Append(NotNull ? " NOT NULL" : " NULL");
		    // A default clause is added only when the column has a default valid for its engine
		    // and type.
		    if (HasDefault(Engine, DataType.ColumnType)) {
			    o.Append(DefaultClause(db, transformDefault));
		    }
		    return o.ToString();
	    }
    }
}
