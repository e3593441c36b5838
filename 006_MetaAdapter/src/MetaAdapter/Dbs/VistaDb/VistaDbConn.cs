/*
 * Wraps a VistaDB provider connection to a file-based database, builds its connection string from
 * the connection info, and runs SQL through new commands that use the configured timeout.
 */
using System.Data;
using System.Runtime.CompilerServices;
using VistaDB.Provider;

namespace MetaAdapter.Dbs.VistaDb
{
    public class VistaDbConn : Meta.Conn
    {
        public VistaDbConn(Meta.ConnInfo info) : base()
        {
            this.ConnectionInfo = info;
            VdbConnection = new VistaDBConnection();
        }

        /// <summary>
        /// The database file is resolved under the |DataDirectory| placeholder and opened
        /// non-exclusively for reading and writing; a Password part is added only when one is set.
        /// </summary>
        protected sealed override string BuildConnectionString()
        => @$"Data Source={QuoteValue("|DataDirectory|" + this.ConnectionInfo.Database)};Open Mode=NonexclusiveReadWrite;" + 
          (!string.IsNullOrEmpty(this.ConnectionInfo.Password) ? @$"Password={QuoteValue(this.ConnectionInfo.Password)};" : "");

        /// <summary>
        /// Casts the base DbConnection, so that connection must be a VistaDBConnection.
        /// </summary>
        VistaDBConnection VdbConnection
        { get => (VistaDBConnection)this.DbConnection; set => base.DbConnection = value; }

        public override IDataReader DataReader(string sql)
        {
            var cmd = new VistaDBCommand(sql, this.VdbConnection);
            cmd.CommandTimeout = this.CommandTimeoutSeconds;
            return cmd.ExecuteReader();
        }

        public IDataReader DataReader(string sql, CommandBehavior behavior)
        {
            var cmd = new VistaDBCommand(sql, this.VdbConnection);
            cmd.CommandTimeout=this.CommandTimeoutSeconds;
            return cmd.ExecuteReader(behavior);
        }

    }
}
