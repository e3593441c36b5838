/*
 * The members PostgresDatabase calls that no file held: the constructor its public
 * constructor chains to (database name and server) and the table filter of its catalog queries.
 */
using Meta;
using Meta.Model;

namespace MetaAdapter.Dbs.Postgres;

public partial class PostgresDatabase
{
    private PostgresDatabase(string? name, Server server) : base(server, name)
    {
    }

    /// <summary>
    /// The " and ..." condition that limits a catalog query to one table, or nothing without a table.
    /// Without a prefix it filters information_schema's table_schema and table_name; with the alias
    /// of pg_class it filters relname and the nspname of the namespace joined beside it.
    /// </summary>
    private string? TableFilter(QualifiedName? table = null, string prefix = "") => table == null
        ? null
        : prefix.Length == 0
            ? TableFilter(table, "table_schema", "table_name")
            : TableFilter(table, prefix == "pg_class." ? "pg_namespace.nspname" : "ns.nspname", prefix + "relname");
}
