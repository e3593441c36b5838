/*
 * Wraps a SQL Server connection for the conversion tool and captures informational server
 * messages. Both constructors funnel into Init, which stores the connection info, builds a
 * SqlConnection from the string that BuildConnectionString rebuilds from that info, and subscribes
 * to InfoMessage so PRINT output and low-severity messages land in the messages list. Readers run
 * their commands on that one shared connection. The static helpers parse connection strings and
 * choose network protocol prefixes.
 */
using System.Data;
using Util;
using Meta.Interfaces;
using Microsoft.Data.SqlClient;
using Meta;

namespace MetaAdapter.Dbs.SqlServer
{
    public class SqlConn : Conn
    {
        public SqlConn(ConnInfo info)
        {
            Init(info);
        }

        /// <summary>
        /// Only server, authentication mode, user, password and database are carried from the
        /// parsed string into ConnInfo; the connection string actually used is rebuilt from them,
        /// so other keywords in the input are not kept.
        /// </summary>
        protected internal SqlConn(string connString)
        {
            SqlConnectionStringBuilder connStringBldr = new SqlConnectionStringBuilder(connString)
            {
                Encrypt = SqlConnectionEncryptOption.Mandatory
            };

            ConnInfo info = new ConnInfo
            {
                Server = connStringBldr.DataSource,
                SqlServerAuthenticationType =
                        connStringBldr.IntegratedSecurity ? SqlServerAuthenticationType.Windows : SqlServerAuthenticationType.Sql,
                Username = connStringBldr.UserID,
                Password = connStringBldr.Password,
                Database = connStringBldr.InitialCatalog
            };
            Init(info);
        }

        private void Init(ConnInfo info)
        {
            ConnectionInfo = info;
            NativeConnection = new SqlConnection(BuildConnectionString());
            // Messages from every command on this connection are appended in arrival order.
            NativeConnection.InfoMessage += NativeConnection_InfoMessage;
        }

        private void NativeConnection_InfoMessage(object sender, SqlInfoMessageEventArgs e)
        {
            messages.Add(e.Message);
        }

        protected override string BuildConnectionString()
        {
            return SqlServer.GetConnectionString(
                ConnectionInfo.Server,
                ConnectionInfo.SqlServerAuthenticationType,
                ConnectionInfo.Username,
                ConnectionInfo.Password,
                ConnectionInfo.Database,
                ConnectionInfo.Port,
                ConnectionTimeoutSeconds);
        }

        public SqlConnection NativeConnection
        {
            get => (SqlConnection)this.DbConnection;
            set => this.DbConnection = value;
        }

        /// <summary>
        /// Each call builds a new command with CommandTimeoutSeconds; the connection must already
        /// be open, and the caller owns and must dispose the returned reader.
        /// </summary>
        public override IDataReader DataReader(string sql)
        {
            return new SqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();
        }

        public IDataReader DataReader(string sql, CommandBehavior behavior)
        {
            return new SqlCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader(behavior);
        }

        #region STATIC METHODS

        /// <summary>
        /// Parses without connecting; integrated security maps to Windows authentication, and
        /// anything else maps to SQL authentication.
        /// </summary>
        public static ConnInfo FromConnString(string connString)
        {
            SqlConnectionStringBuilder connStringBldr = new SqlConnectionStringBuilder(connString);
            ConnInfo info = new ConnInfo(EngineType.SQLServer)
            {
                Server = connStringBldr.DataSource,
                SqlServerAuthenticationType = connStringBldr.IntegratedSecurity ? SqlServerAuthenticationType.Windows : SqlServerAuthenticationType.Sql,
                Username = connStringBldr.UserID,
                Password = connStringBldr.Password,
                Database = connStringBldr.InitialCatalog
            };
            return info;
        }

        /// <summary>
        /// Maps a network library to its protocol prefix. Default picks lpc when Util.Helper.IsLocalhost
        /// accepts the server name, except for ".", which gives tcp. Any other enum value throws.
        /// </summary>
        public static string Library(SqlServerNetworkLibraryType library, string server)
        {
            switch (library)
            {
                case SqlServerNetworkLibraryType.NamedPipes:
                    return "np"; // named pipes
                case SqlServerNetworkLibraryType.TCPIP:
                    return "tcp"; // Internet Protocol (IP)
                case SqlServerNetworkLibraryType.SharedMemory:
                    return "lpc"; // Local procedure call (LPC)
                case SqlServerNetworkLibraryType.Default:
                    return Util.Helper.IsLocalhost(server) && server != "." ? "lpc" : "tcp";
                default:
                    throw new System.Runtime.CompilerServices.SwitchExpressionException(library);
            }
        }
        #endregion
    }
}
