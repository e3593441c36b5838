/*
 * Abstract base for Db2 tables that passes the name and database to Table.
 */
using Meta;
using Meta.Interfaces;
using Meta.Model;

namespace MetaAdapter.Dbs.Db2;

public abstract class Db2Table : Table
{ 
	protected Db2Table(QualifiedName name, IDatabase db) : base(name, db)
	{
	}
}
