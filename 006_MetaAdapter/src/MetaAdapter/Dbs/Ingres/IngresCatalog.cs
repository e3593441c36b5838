/*
 * The catalog names IngresDatabase reads: Field holds the column names of the catalog rows it reads
 * (the standard catalogs iischema, iitables, iicolumns, iiindexes, iiindex_columns and
 * iiref_constraints) with the flag values it compares them with, and SQL the queries that the
 * fetches of schemas, tables and foreign keys run.
 */
namespace MetaAdapter.Dbs.Ingres;

internal static class Field
{
    public const string SCHEMA_NAME = "schema_name";
    public const string TABLE_BASE_NAME = "table_name";
    public const string TABLE_OWNER = "table_owner";

    public const string COLUMN_NAME = "column_name";
    public const string COLUMN_NOT_NULLS = "column_nulls";
    public const string COLUMN_TYPE_NAME = "column_datatype";
    public const string COLUMN_WIDTH = "column_length";
    public const string COLUMN_SCALE = "column_scale";
    public const string COLUMN_HAS_DEFAULT = "column_defaults";
    public const string HAS_DEFAULT = "Y";
    public const string COLUMN_DEFAULT_VALUE = "column_default_val";

    public const string INDEX_NAME = "index_name";
    public const string INDEX_IS_UNIQUE = "unique_rule";
    public const string PK_IS_UNIQUE = "U";
    public const string INDEX_COLUMN_NAME = "column_name";
    public const string COLUMN_SORT_ORDER = "sort_direction";
    public const string SORT_ORDER_ASC = "A";
    public const string INDEX_BASE_NAME = "base_name";
    public const string INDEX_BASE_OWNER = "base_owner";

    public const string FK_CONSTRAINT = "ref_constraint_name";
    public const string FK_TABLE_OWNER = "ref_schema_name";
    public const string FK_TABLE_NAME = "ref_table_name";
    public const string PK_TABLE_OWNER = "unique_schema_name";
    public const string PK_TABLE_NAME = "unique_table_name";
}

internal static class SQL
{
    public const string FetchSchemas = "SELECT schema_name FROM iischema ORDER BY schema_name";

    public const string FetchTables =
        "SELECT table_name, table_owner FROM iitables WHERE table_type = 'T' AND system_use <> 'S' ORDER BY table_owner, table_name";

    public const string FetchTableFks =
        "SELECT ref_constraint_name, ref_schema_name, ref_table_name, unique_schema_name, unique_table_name " +
        "FROM iiref_constraints ORDER BY ref_schema_name, ref_table_name, ref_constraint_name";
}
