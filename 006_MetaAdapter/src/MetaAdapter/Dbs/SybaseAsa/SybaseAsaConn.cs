/*
 * Connects to SAP SQL Anywhere through an SAConnection held by the base Conn class. It builds the
 * connection string from the stored ConnInfo and runs queries as data readers. The connection is
 * created when the object is built.
 */
using System.Data;
using Meta;
using Meta.Interfaces;
using Sap.Data.SQLAnywhere;
using Util.Extensions;

namespace MetaAdapter.Dbs.SybaseAsa
{
    /// <summary>
    /// Sybase Asa Conn
    /// </summary>
    public class SybaseAsaConn : Conn
    {
        /// <summary>
        /// Constructs a new instance.
        /// </summary>
        /// <param name="info">The connection info</param>
        public SybaseAsaConn(ConnInfo info)
        {
            ConnectionInfo = info;
            // The SAConnection is created without a connection string; BuildConnectionString
            // supplies that text.
            SetConn(new SAConnection());
        }

        /// <summary>
        /// Builds the type-specific connection string.
        /// </summary>
        protected sealed override string BuildConnectionString()
        {
            return ComposeConnectionString(ConnectionInfo);
        }

        /// <summary>
        /// Builds the connection string with the provided <paramref name="info"/>.
        /// </summary>
        /// <param name="info">The connection info to use.</param>
        /// <returns>A Sybase ASA connection string</returns>
        internal static string ComposeConnectionString(ConnInfo info)
        {
            // Server name, user, password and database name are always set on the builder.
            var builder = new SAConnectionStringBuilder()
            {
                ServerName = info.SybaseServerName,
                UserID = info.Username,
                Password = info.Password,
                DatabaseName = info.Database
            };

            if (info.Server.HasContent())
            {
                // A server value that already has a colon is used as the host as it is. Otherwise
                // the port is added, so server db and port 2638 become db:2638.
                builder.Host = info.Server.Contains(':') ? info.Server : $"{info.Server}:{info.Port}";
            }

            if (info.Charset.HasContent())
            {
                // The charset is set only when one is given, so an empty value leaves the
                // provider's default.
                builder.Charset = info.Charset;
            }

            return builder.ToString();
        }

        private SAConnection GetConn()
        {
            // The cast holds because the constructor stores an SAConnection.
            return (SAConnection)DbConnection;
        }

        private void SetConn(SAConnection connection)
        {
            DbConnection = connection;
        }

        /// <summary>
        /// Executes <paramref name="sql"/> and returns a reader.
        /// </summary>
        /// <param name="sql">A SQL statement to execute</param>
        /// <returns>A reader</returns>
        public override IDataReader DataReader(string sql)
        {
            // Each call creates a new command on the shared connection and applies the configured
            // timeout. The reader runs on that connection.
            var cmd = new SACommand(sql, GetConn())
            {
                CommandTimeout = CommandTimeoutSeconds
            };
            return cmd.ExecuteReader();
        }

        /// <summary>
        /// Executes <paramref name="sql"/> with the provided <paramref name="behavior"/> and returns a reader.
        /// </summary>
        /// <param name="sql">A SQL statement to execute</param>
        /// <returns>A reader</returns>
        public IDataReader DataReader(string sql, CommandBehavior behavior)
        {
            var cmd = new SACommand(sql, GetConn())
            {
                CommandTimeout = CommandTimeoutSeconds
            };
            // The behavior goes straight to ExecuteReader, for example
            // CommandBehavior.CloseConnection to close the connection when the reader closes.
            return cmd.ExecuteReader(behavior);
        }
    }
} // end namespace
