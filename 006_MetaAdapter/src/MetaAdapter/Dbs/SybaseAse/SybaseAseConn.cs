/*
 * Opens Sybase ASE connections through AdoNetCore.AseClient and runs reader queries on them. The
 * constructor stores the connection info and an unopened AseConnection in the base class.
 * BuildConnectionString supplies the connection string, aiming at the local end of an SSH tunnel
 * when one is used. An encoding provider is registered first so that Sybase charset names resolve
 * to .NET encodings.
 */
using System;
using System.Data;
using AdoNetCore.AseClient;
using FluentValidation;
using Meta;
using Util;
using Util.Extensions;

namespace MetaAdapter.Dbs.SybaseAse
{
    public class SybaseAseConn : Conn
    {
        public SybaseAseConn(ConnInfo info)
        {
            ConnectionInfo = info;
            Db(new AseConnection());
        }
        private AdoNetCore.AseClient.AseConnection Db()
        {
            return (AdoNetCore.AseClient.AseConnection)this.DbConnection;
        }

        private void Db(AdoNetCore.AseClient.AseConnection value)
        {
            this.DbConnection = value;
        }

        protected override sealed string BuildConnectionString()
        {
            var port = ConnectionInfo.UseSsh
                ? ConnectionInfo.SshLocalForwardingPort
                : ConnectionInfo.Port;
            var server = ConnectionInfo.UseSsh
                ? "127.0.0.1"
                : ConnectionInfo.Server;

            // The registration is process-wide, so it affects every later Encoding.GetEncoding
            // call by name.
            System.Text.Encoding.RegisterProvider(new AseEncodingProvider());

            var info = new ConnInfo
            {
                Server = server,
                Username = ConnectionInfo.Username,
                Password = ConnectionInfo.Password,
                Port = port,
                Database = ConnectionInfo.Database,
                // A charset with no content becomes iso_1, the same default the string overload uses.
                Charset = ConnectionInfo.Charset.HasContent() ? ConnectionInfo.Charset : "iso_1"
            };

            return SybaseAseConn.GetConnectionString(info);
        }

        public override IDataReader DataReader(string sql)
        {
            // Uses the base class command timeout; the caller owns the returned reader and must
            // dispose it.
            return new AseCommand(sql, Db()) { CommandTimeout = CommandTimeoutSeconds }.ExecuteReader();
        }
        
        public static string GetConnectionString(ConnInfo info)
        {
            return GetConnectionString(info.Server, info.Port, info.Username, info.Password, info.Database, info.Charset);
        }
        
        public static string GetConnectionString(string server, int port, string username, string password, string database, string charset = "iso_1")
        {
            return $"Data Source={server};" +
                   $"Port={port};" +
                   $"Uid={username};" +
                   $"Pwd={password};" +
                   $"Database={database};" +
                   $"CharSet={charset};" +
                   $"Connection Timeout={int.MaxValue}";
        }
        
        public class AseEncodingProvider : System.Text.EncodingProvider
        {
            /// <summary>
            /// Always returns null, so lookups by code page number go on to other providers or
            /// built-in encodings.
            /// </summary>
            public override System.Text.Encoding GetEncoding(int codepage)
            {
                return null;
            }

            public override System.Text.Encoding GetEncoding(string name)
            {
                System.Text.Encoding result = null;
                try
                {
                    // A name is tried as a bare number, then as a number after a two-character
                    // prefix ("cp850" gives 850), then as a name; a name shorter than two
                    // characters throws in Substring, and the catch handles it.
                    if (int.TryParse(name, out var codepage))
                    {
                        result = System.Text.CodePagesEncodingProvider.Instance.GetEncoding(codepage);
                    }
                    else
                    {
                        result = int.TryParse(name.Substring(2), out codepage)
                            ? System.Text.CodePagesEncodingProvider.Instance.GetEncoding(codepage)
                            : System.Text.CodePagesEncodingProvider.Instance.GetEncoding(name);
                    }
                }
                catch (Exception ex)
                {
                    Util.Helper.DebugLog(ex, (string)null, "AseEncodingProvider.GetEncoding");
                }
                // A name that is not found or that fails falls back to code page 28591, so this
                // method never returns null.
                return result ?? System.Text.Encoding.GetEncoding(28591);
            }
        }
    }
}
