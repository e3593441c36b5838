/*
 * Writes one column line of a CREATE TABLE statement for the embedded engine: a tab indent, the
 * expanded name, the data type, an optional default and NOT NULL.
 */
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;
using static Util.Extensions.ObjectExtensions;


namespace MetaAdapter.Dbs.NexusDb;

public class NexusDbColumn : TableColumn
{
	public NexusDbColumn(string colName, IEngine engine) : base(colName, engine)
	{
	}

    public override string Ddl(IDatabase db, bool transformDefault)
	{
		var sb = new StringBuilder();
					
		sb.Append('\t');	//indent
		sb.Append(db.Expanded(Name));

		sb.Append(' ');
		sb.Append(DataType);

		// The default clause is added only when HasDefault accepts this engine and type;
		// transformDefault is passed on unchanged.
		if (HasDefault(Engine, DataType.ColumnType))
			{
            sb.Append(DefaultClause(db, transformDefault));
			}

		sb.Append(NotNull ? " NOT NULL" : string.Empty);

		return sb.ToString();
	}
}
