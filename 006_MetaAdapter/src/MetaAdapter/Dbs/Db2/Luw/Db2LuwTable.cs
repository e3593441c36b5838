/*
 * Table for Db2 LUW whose added columns are Db2LuwColumn instances built with the parent
 * database's engine, so ParentDatabase must be set before AddColumn is called.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Db2.Luw;

public class Db2LuwTable : Table
{
	public Db2LuwTable(QualifiedName name, IDatabase db) : base(name, db)
	{
	}
	
	public override TableColumn AddColumn(string colName)
	{
		return AddColumn(new Db2LuwColumn(colName, this.ParentDatabase!.Engine));
	}
}
