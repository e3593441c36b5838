/*
 * Sets up the cloud SQL Server server object with its own engine and connection, and turns
 * connection details into a SqlClient connection string. The string sets credentials according to
 * the chosen sign-in method. It then fixes encryption, turns off multiple result sets and pooling,
 * and enforces a minimum connect timeout.
 */
using System.Runtime.CompilerServices;
using Meta;
using Meta.ConnInfos;
using Meta.Engines;
using Meta.Interfaces;
using Meta.Model;
using Microsoft.Data.SqlClient;
using Util;

namespace MetaAdapter.Dbs.SqlServerAzure;

public class SqlAzureServer : SqlServer.SqlServer
{
    /// <summary>
    /// Used for ordinary instances; the protected constructor lets a subclass pass another engine
    /// and assign its own Connection.
    /// </summary>
    public SqlAzureServer(ConnInfo info) : base(info, new SqlAzureEngine())
    {
        Connection = new SqlAzureConn(info);
    }

    protected SqlAzureServer(ConnInfo info, IEngine engine) : base(info, engine)
    {
    }

    /// <summary>
    /// Each authentication type sets its own method and only the credentials it needs. A missing
    /// username or password becomes an empty string, and an unknown type throws
    /// SwitchExpressionException.
    /// </summary>
    internal static string BuildConnectionString(SqlAzureConnInfo info, bool encrypt, int timeout)
    {
        var csb = new SqlConnectionStringBuilder();
        switch (info.AuthenticationType)
        {
            case SqlServerAuthenticationType.SqlServer:
                csb.UserID = info.Username ?? string.Empty;
                csb.Password = info.Password ?? string.Empty;
                csb.Authentication = SqlAuthenticationMethod.SqlPassword;
                break;
            case SqlServerAuthenticationType.AadIntegrated:
                csb.Authentication = SqlAuthenticationMethod.ActiveDirectoryIntegrated;
                break;
            case SqlServerAuthenticationType.AadManagedIdentity:
                csb.UserID = info.ClientId ?? string.Empty;
                csb.Authentication = SqlAuthenticationMethod.ActiveDirectoryManagedIdentity;
                break;
            case SqlServerAuthenticationType.AadPassword:
                csb.UserID = info.Username ?? string.Empty;
                csb.Password = info.Password ?? string.Empty;
                csb.Authentication = SqlAuthenticationMethod.ActiveDirectoryPassword;
                break;
            case SqlServerAuthenticationType.AadMfa:
                csb.Authentication = SqlAuthenticationMethod.ActiveDirectoryInteractive;
                break;
            case SqlServerAuthenticationType.AadServicePrincipal:
                csb.Authentication = SqlAuthenticationMethod.ActiveDirectoryServicePrincipal;
                // username=client-id, password=client-secret
                csb.UserID = info.ClientId ?? string.Empty;
                csb.Password = info.ClientSecret ?? string.Empty;
                break;
            default:
                throw new SwitchExpressionException(info.AuthenticationType);
        }

        csb.DataSource = info.Server ?? string.Empty;
        csb.InitialCatalog = info.Database ?? string.Empty;
        // Encryption is Mandatory when requested and Optional otherwise.
        csb.Encrypt = encrypt ? SqlConnectionEncryptOption.Mandatory : SqlConnectionEncryptOption.Optional;
        csb.MultipleActiveResultSets = false;
        csb.Pooling = false; // default true
        csb.ApplicationName = Util.Helper.AppDescription;
        // Timeouts from 1 to 59 seconds are raised to 60, while zero, negatives and 60 or more
        // pass through unchanged. For example, 15 becomes 60 and 90 stays 90.
        csb.ConnectTimeout = timeout is > 0 and < 60 ? 60 : timeout; // default 15
        return csb.ToString();
    }
}
