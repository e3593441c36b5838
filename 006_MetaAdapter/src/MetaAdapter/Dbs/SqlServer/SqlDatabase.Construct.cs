/*
 * The constructors and statementEnd of SqlDatabase, which its callers use (the engine factory,
 * GetDatabase, ApsDatabase, SqlAzureDatabase, LocalDbDatabase) and the other piece declares no body for.
 * A derived engine hands in its own server; otherwise a SqlServer is built from the same
 * connection info. Without a name the database comes from info.Database.
 */
using Meta;

namespace MetaAdapter.Dbs.SqlServer
{
    public partial class SqlDatabase
    {
        /// <summary>
        /// Appended to generated DDL; the static constructor sets it.
        /// </summary>
        static readonly string? statementEnd;

        public SqlDatabase(ConnInfo info, Server? server = null, string? name = null)
            : base(server ?? new SqlServer(info), name ?? info.Database)
        {
            Info = info;
        }
    }
}
