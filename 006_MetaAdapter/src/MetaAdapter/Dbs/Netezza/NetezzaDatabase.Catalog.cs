/*
 * The catalog names that NetezzaDatabase's queries are built from, which no file
 * held: the database, schema and object-name columns of Netezza's system views, the views and the
 * key-data function the queries read, and the column aliases of the distribution query. They
 * follow the vendor's documented system views; with no Netezza server on this machine they are
 * untried.
 */
namespace MetaAdapter.Dbs.Netezza;

public partial class NetezzaDatabase
{
	protected const string DatabaseName = "DATABASE";
	protected const string SchemaName = "SCHEMA";
	protected const string TableName = "TABLENAME";

	protected const string TablesSystem = "_V_TABLE";
	protected const string TableColumnsSystem = "_V_RELATION_COLUMN";
	protected const string ColumnDefaultSystem = "_V_RELATION_COLUMN_DEF";
	protected const string TableDistributionSystem = "_V_TABLE_DIST_MAP";
	protected const string TableSizeView = "_V_TABLE_STORAGE_STAT";
	protected const string IndexInfoName = "_V_INDEX";
	protected const string ConstraintInformationFunction = "_V_RELATION_KEYDATA";

	protected const string DistributionStyle = "DISTSTYLE";
	protected const string DistributionKeys = "DISTKEYS";

	/// <summary>The catalog column as a quoted identifier, so the reader finds it under the same name.</summary>
	protected static string Q(string name) => $"\"{name}\"";
}
