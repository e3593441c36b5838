/*
 * SQL Server table variant whose added columns are always LocalDbColumn instances bound to the
 * parent database's engine.
 */
using MetaAdapter.Dbs.SqlServer;
using Meta;
using Meta.Model;

namespace MetaAdapter.Dbs.LocalDb;

public class LocalDbTable : SqlTable
{
	public LocalDbTable(QualifiedName name, LocalDbDatabase db) : base(name, db)
	{
	}

	public override TableColumn AddColumn(string colName) => AddColumn(new LocalDbColumn(colName, ParentDatabase.Engine));
}
