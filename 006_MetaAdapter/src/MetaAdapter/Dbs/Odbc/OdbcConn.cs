/*
 * Opens ODBC connections, building the connection string either from a DSN with optional
 * credentials or from a connection string given as is, and runs reader queries on them. The string
 * is built once in the constructor, so later changes to ConnectionInfo do not affect an existing
 * connection. Each DataReader call creates a new command with the configured timeout; the
 * connection must already be open.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Runtime.CompilerServices;
using Meta;

namespace MetaAdapter.Dbs.Odbc {
    public class OdbcConn : Conn {
        public OdbcConn(ConnInfo info) {
            ConnectionInfo = info;
            // ConnectionInfo has to be set before BuildConnectionString runs, because that method
            // reads it.
            NativeConnection = new OdbcConnection(BuildConnectionString());           
        }


        protected sealed override string BuildConnectionString() {
            switch (ConnectionInfo.OdbcConnMode) {

                case OdbcConnectionMode.Dsn: {
                    // A null DSN becomes an empty string, so the builder always gets a Dsn key.
                    var builder = new OdbcConnectionStringBuilder {
                        Dsn = ConnectionInfo.OdbcDsn ?? string.Empty
                    };

                    // Credentials are added only when a username is present. For example, DSN
                    // "Sales" with no username gives a string with just the Dsn key.
                    if (!string.IsNullOrEmpty(ConnectionInfo.Username)) {
                        builder.Add("uid", ConnectionInfo.Username);
                        builder.Add("pwd", ConnectionInfo.Password);
                    }
                    // Minor magic
                    if (ConnectionInfo.Type == EngineType.Informix) {
                        // For Informix sources, a Protocol key is added on top of the DSN
                        // settings.
                        builder.Add("Protocol", "onsoctcp");
                    }
                    return builder.ConnectionString;
                }
                case OdbcConnectionMode.ConnectionString:
                    // The string is returned as stored, without any builder processing.
                    return ConnectionInfo.OdbcConnectionString;
            }
            // Any mode other than the two handled here throws, so adding a new mode needs a new
            // case.
            throw new SwitchExpressionException(ConnectionInfo.OdbcConnMode);
        }

        public OdbcConnection NativeConnection {
            // The getter casts the base connection and throws if it is not an OdbcConnection.
            get => (OdbcConnection)DbConnection;
            set => DbConnection = value;
        }
        public override IDataReader DataReader(string sql) {
            var cmd = new OdbcCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds };
            return cmd.ExecuteReader();
        }
        public IDataReader DataReader(string sql, CommandBehavior behavior) {
            var cmd = new OdbcCommand(sql, NativeConnection) { CommandTimeout = CommandTimeoutSeconds };
            // The caller picks the behavior; with CommandBehavior.CloseConnection, for example,
            // closing the reader also closes the connection.
            return cmd.ExecuteReader(behavior);
        }

    }
}
