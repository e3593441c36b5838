/*
 * The catalog queries of VerticaDatabase that its fetches name and no file holds. FetchSchemas and
 * FetchTables read SchemaName and TableName; the column queries give one row per column with the
 * fields MapColumn reads. GetTableColumnsSql ends open, so that FetchSingleTableColumns appends
 * the table's condition and closes it; GetAllTablesColumnsSql ends where FetchAllTableColumnsAtOnce
 * names it "c" and joins the table list.
 */
namespace MetaAdapter.Dbs.Vertica
{
	public partial class VerticaDatabase
	{
		private const string GetSchemasSql =
			"SELECT schema_name AS SchemaName FROM v_catalog.schemata WHERE NOT is_system_schema ORDER BY schema_name";

		private const string GetAllTablesSql =
			"SELECT table_schema AS SchemaName, table_name AS TableName FROM v_catalog.tables";

		private const string ColumnsSql =
			"SELECT table_schema AS SchemaName, table_name AS TableName, column_name AS ColumnName, ordinal_position AS position, " +
			"data_type AS DataType, character_maximum_length AS TypePrecision, numeric_precision AS NumericPrecision, " +
			"numeric_scale AS NumericScale, is_nullable AS IsNullable, is_identity AS IsIdentity, column_default AS ColumnDefault " +
			"FROM v_catalog.columns";

		private const string GetTableColumnsSql = $"SELECT * FROM (SELECT * FROM ({ColumnsSql}) c0 WHERE ";

		private const string GetAllTablesColumnsSql = $"SELECT c.* FROM ({ColumnsSql})";
	}
}
