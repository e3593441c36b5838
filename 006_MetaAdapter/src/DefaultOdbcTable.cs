/// <summary>
/// Binds a qualified name to an ODBC database and adds nothing to the base table.
/// </summary>
internal sealed class DefaultOdbcTable : MetaAdapter.Dbs.Odbc.OdbcTable
{
	public DefaultOdbcTable(Meta.QualifiedName name, MetaAdapter.Dbs.Odbc.OdbcDatabase database)
		: base(name, database)
	{
	}
}
