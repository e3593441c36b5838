/*
 * Opens Access files through OLE DB. The constructor builds the connection string once. That
 * string uses the newest installed ACE provider, or else the newest Jet provider. It also adds the
 * password, the system database settings and a no-lock mode.
 */
using Meta;
using System;
using System.Linq;
using Util;
using Util.Extensions;
using System.Data.OleDb;
using System.Data.Common;
using MetaAdapter.Dbs.OleDb;
using System.Runtime.Versioning;

namespace MetaAdapter.Dbs.Access
{
    [SupportedOSPlatform("Windows")]
    public class AccessConn : OleDbConn
    {
        /// <summary>
        /// The connection string is fixed here, so later changes to ConnectionInfo do not reach
        /// NativeConnection.
        /// </summary>
        public AccessConn(ConnInfo info) : base(info){
            NativeConnection = new OleDbConnection(BuildConnectionString());
        }

        protected sealed override string BuildConnectionString() => GetConnectionString(ConnectionInfo);

        public static string GetConnectionString(ConnInfo info)
        {
            // A null info gives an empty string, not an exception.
            if (info == null) return string.Empty;
            // Can be empty when neither ACE nor Jet is installed; the builder then carries an
            // empty Provider.
            string provider = GetPreferredProvider();
            OleDbConnectionStringBuilder builder = new()
            {
                Provider = provider,
                DataSource = info.Database,
            };

            Util.Helper.DebugLog("CS Builder Access - " + (Environment.Is64BitProcess ? "64-bit" : "32-bit") + " Provider: " + provider);

            if (info.Password.HasContent()) OleDbHelper.TrySetOleDbProperty(builder, "Jet OLEDB:Database Password", info.Password);
            // The three system-database properties are set only when a system database path is
            // given.
            if (info.AccessSysDatabase.HasContent())
            {
                OleDbHelper.TrySetOleDbProperty(builder, "Jet OLEDB:System database", info.AccessSysDatabase);
                OleDbHelper.TrySetOleDbProperty(builder, "User ID", info.AccessSysUsername);
                OleDbHelper.TrySetOleDbProperty(builder, "Jet OLEDB:System Database Password", info.AccessSysPassword);
            }
            // Set on every connection, whatever other settings are present.
            OleDbHelper.TrySetOleDbProperty(builder, "Jet OLEDB:LDB Locking Mode", "No Lock");
            return builder.ConnectionString;
        }

        private static string GetPreferredProvider()
        {
            var providers = OleDbHelper.InstalledOleDbProviders().ToArray();

            // Prefer ACE
            var ace = providers.Where(p => p.StartsWithSimple("Microsoft.ACE.OLEDB")).OrderByDescending(p => p).FirstOrDefault();
            if (ace != null) return ace;

            // Fallback to Jet
            var jet = providers.Where(p => p.StartsWithSimple("Microsoft.Jet.OLEDB")).OrderByDescending(p => p).FirstOrDefault();
            return jet ?? string.Empty;
        }

        /// <summary>
        /// Re-enumerates the installed providers on every read.
        /// </summary>
        public static bool IsMicrosoftAccessOleDbProviderInstalled => GetPreferredProvider().HasContent();
    }
}
