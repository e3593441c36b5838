/*
 * Captures a SQL Server database's option flags as a fixed set of 24 booleans. The reading
 * constructor picks its query by server major version: version 11 and later read columns from a
 * single sys.databases row, while older servers return DATABASEPROPERTYEX rows that are matched by
 * property name. A second constructor takes every flag explicitly. The read-only properties expose
 * the flags unchanged. Flags start false and are written only during construction.
 */
using Meta.Interfaces;
using Meta.Model;
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Security.Cryptography;
using Util;

namespace MetaAdapter.Dbs.SqlServer
{
    /// <summary>
    /// Holds one snapshot of database options; it never queries again, so later changes on the
    /// server are not reflected.
    /// </summary>
    public class SqlDbProperties
    {
        /// <summary>
        /// Each field holds one database option and is written only by a constructor or the query
        /// method it calls; a flag that the query never reports stays false.
        /// </summary>
        private bool ansiNullDefault;

        private bool ansiNullsEnabled;

        private bool ansiPaddingEnabled;

        private bool ansiWarningsEnabled;

        private bool arithmeticAbortEnabled;

        private bool autoCreateStatistics;

        private bool autoUpdateStatistics;

        private bool autoClose;

        private bool autoShrink;

        private bool concatenationOfNullYieldsNull;

        private bool closeCursorOnCommitEnabled;

        private bool dboUseOnly;

        private bool localCursorsDefault;

        private bool mergePublish;

        private bool numericRoundAbortEnabled;

        private bool offline;

        private bool published;

        private bool quotedIdentifier;

        private bool readOnly;

        private bool recursiveTriggers;

        private bool selectIntoBulkcopy;

        private bool singleUser;

        private bool subscribed;

        private bool tornPageDetection;

        /// <summary>
        ///     Pull SQL Server database settings from existing database
        /// </summary>
        public SqlDbProperties(string dbName, SqlConnection sqlC, SqlDatabase sqlDatabase)
        {
            // MajorVersion 11 or above uses the catalog-view query; for example, version 10 falls
            // back to the property-name rows.
            if (sqlDatabase.MajorVersion >= 11)
            {
                QueryDbSettings1(dbName, sqlC);
            }
            else
            {
                QueryDbSettings2(dbName, sqlC);
            }
        }

        /// <summary>
        /// Reads all flags from one sys.databases row on the connection passed in, which must
        /// already be open.
        /// </summary>
        private void QueryDbSettings1(string dbName, SqlConnection sqlC)
        {
            const string sqlQueryDbSettings =
                    "SELECT is_ansi_null_default_on, is_ansi_nulls_on, is_ansi_padding_on, is_ansi_warnings_on, " +
                    "is_arithabort_on, is_auto_create_stats_on, is_auto_update_stats_on, is_auto_close_on, " +
                    "is_auto_shrink_on, is_concat_null_yields_null_on, is_cursor_close_on_commit_on, " +
                    "is_local_cursor_default, is_merge_published AS is_merge_publish, is_numeric_roundabort_on, " +
                    "CASE state_desc WHEN 'OFFLINE' THEN 1 ELSE 0 END AS is_offline, is_published, " +
                    "is_quoted_identifier_on, is_read_only, is_recursive_triggers_on, " +
                    "CASE user_access_desc WHEN 'SINGLE_USER' THEN 1 ELSE 0 END AS is_single_user, is_subscribed, " +
                    "CASE snapshot_isolation_state_desc WHEN 'ON' THEN 1 WHEN 'IN_TRANSITION_TO_ON' THEN 1 ELSE 0 END AS is_snapshot_isolation_on, " +
                    "CASE page_verify_option_desc WHEN 'TORN_PAGE_DETECTION' THEN 1 ELSE 0 END AS is_torn_page_detection_on " +
                    "FROM sys.databases WHERE name = @dbName";
            // The command and reader are disposed when the block ends, so every value is copied
            // into a field before leaving.
            using (SqlCommand command = new SqlCommand(sqlQueryDbSettings, sqlC))
            {
                // A null name is bound as an empty string rather than a null value.
                command.Parameters.AddWithValue("@dbName", dbName ?? string.Empty);
                using (SqlDataReader r = command.ExecuteReader())
                {
                    // Only the first row is read; if no database has that name there is no current
                    // row, and the column reads below throw.
                    r.Read();
                    // Convert.ToBoolean turns the bit columns into bool, so 1 gives true and 0
                    // gives false; a DBNull value throws here.
                    ansiNullDefault = Convert.ToBoolean(r["is_ansi_null_default_on"]);
                    ansiNullsEnabled = Convert.ToBoolean(r["is_ansi_nulls_on"]);
                    ansiPaddingEnabled = Convert.ToBoolean(r["is_ansi_padding_on"]);
                    ansiWarningsEnabled = Convert.ToBoolean(r["is_ansi_warnings_on"]);
                    arithmeticAbortEnabled = Convert.ToBoolean(r["is_arithabort_on"]);
                    autoCreateStatistics = Convert.ToBoolean(r["is_auto_create_stats_on"]);
                    autoUpdateStatistics = Convert.ToBoolean(r["is_auto_update_stats_on"]);
                    autoClose = Convert.ToBoolean(r["is_auto_close_on"]);
                    autoShrink = Convert.ToBoolean(r["is_auto_shrink_on"]);
                    concatenationOfNullYieldsNull = Convert.ToBoolean(r["is_concat_null_yields_null_on"]);
                    closeCursorOnCommitEnabled = Convert.ToBoolean(r["is_cursor_close_on_commit_on"]);
                    // DboUseOnly is fixed to false on this path, regardless of what the server
                    // returns.
                    dboUseOnly = false;
                    localCursorsDefault = Convert.ToBoolean(r["is_local_cursor_default"]);
                    mergePublish = Convert.ToBoolean(r["is_merge_publish"]);
                    numericRoundAbortEnabled = Convert.ToBoolean(r["is_numeric_roundabort_on"]);
                    // Offline is true only when the database state is OFFLINE.
                    offline = Convert.ToBoolean(r["is_offline"]);
                    published = Convert.ToBoolean(r["is_published"]);
                    quotedIdentifier = Convert.ToBoolean(r["is_quoted_identifier_on"]);
                    readOnly = Convert.ToBoolean(r["is_read_only"]);
                    recursiveTriggers = Convert.ToBoolean(r["is_recursive_triggers_on"]);
                    // SelectIntoBulkcopy is always set to true on this path, whatever the server
                    // reports.
                    selectIntoBulkcopy = true;
                    // SingleUser is true only when the access mode is SINGLE_USER.
                    singleUser = Convert.ToBoolean(r["is_single_user"]);
                    subscribed = Convert.ToBoolean(r["is_subscribed"]);
                    tornPageDetection = Convert.ToBoolean(r["is_torn_page_detection_on"]);
                }
            }
        }

        /// <summary>
        /// Older-server path: the connection must be open, and the fields rely on their default
        /// false for any property the server does not return.
        /// </summary>
        private void QueryDbSettings2(string dbName, SqlConnection sqlC)
        {
            // DATABASEPROPERTYEX is checked per option, one row is returned for each option that is
            // on, and each returned row's first column is read as a property name.
            const string sqlQueryDbSettings =
                                "SELECT N'IsAnsiNullDefault' WHERE DATABASEPROPERTYEX(@dbName, N'IsAnsiNullDefault') = 1 UNION ALL " +
                                "SELECT N'IsAnsiNullsEnabled' WHERE DATABASEPROPERTYEX(@dbName, N'IsAnsiNullsEnabled') = 1 UNION ALL " +
                                "SELECT N'IsAnsiPaddingEnabled' WHERE DATABASEPROPERTYEX(@dbName, N'IsAnsiPaddingEnabled') = 1 UNION ALL " +
                                "SELECT N'IsAnsiWarningsEnabled' WHERE DATABASEPROPERTYEX(@dbName, N'IsAnsiWarningsEnabled') = 1 UNION ALL " +
                                "SELECT N'IsArithmeticAbortEnabled' WHERE DATABASEPROPERTYEX(@dbName, N'IsArithmeticAbortEnabled') = 1 UNION ALL " +
                                "SELECT N'IsAutoCreateStatistics' WHERE DATABASEPROPERTYEX(@dbName, N'IsAutoCreateStatistics') = 1 UNION ALL " +
                                "SELECT N'IsAutoUpdateStatistics' WHERE DATABASEPROPERTYEX(@dbName, N'IsAutoUpdateStatistics') = 1 UNION ALL " +
                                "SELECT N'IsAutoClose' WHERE DATABASEPROPERTYEX(@dbName, N'IsAutoClose') = 1 UNION ALL " +
                                "SELECT N'IsAutoShrink' WHERE DATABASEPROPERTYEX(@dbName, N'IsAutoShrink') = 1 UNION ALL " +
                                "SELECT N'IsConcatenationOfNullYieldsNull' WHERE DATABASEPROPERTYEX(@dbName, N'IsNullConcat') = 1 UNION ALL " +
                                "SELECT N'IsCloseCursorOnCommitEnabled' WHERE DATABASEPROPERTYEX(@dbName, N'IsCloseCursorsOnCommitEnabled') = 1 UNION ALL " +
                                "SELECT N'IsDboUseOnly' WHERE CONVERT(nvarchar(128), DATABASEPROPERTYEX(@dbName, N'UserAccess')) = N'RESTRICTED_USER' UNION ALL " +
                                "SELECT N'IsLocalCursorsDefault' WHERE DATABASEPROPERTYEX(@dbName, N'IsLocalCursorsDefault') = 1 UNION ALL " +
                                "SELECT N'IsMergePublish' WHERE DATABASEPROPERTYEX(@dbName, N'IsMergePublished') = 1 UNION ALL " +
                                "SELECT N'IsNumericRoundAbortEnabled' WHERE DATABASEPROPERTYEX(@dbName, N'IsNumericRoundAbortEnabled') = 1 UNION ALL " +
                                "SELECT N'IsOffline' WHERE CONVERT(nvarchar(128), DATABASEPROPERTYEX(@dbName, N'Status')) = N'OFFLINE' UNION ALL " +
                                "SELECT N'IsPublished' WHERE DATABASEPROPERTYEX(@dbName, N'IsPublished') = 1 UNION ALL " +
                                "SELECT N'IsQuotedIdentifier' WHERE DATABASEPROPERTYEX(@dbName, N'IsQuotedIdentifiersEnabled') = 1 UNION ALL " +
                                "SELECT N'IsReadOnly' WHERE CONVERT(nvarchar(128), DATABASEPROPERTYEX(@dbName, N'Updateability')) = N'READ_ONLY' UNION ALL " +
                                "SELECT N'IsRecursiveTriggers' WHERE DATABASEPROPERTYEX(@dbName, N'IsRecursiveTriggersEnabled') = 1 UNION ALL " +
                                "SELECT N'IsSelectIntoBulkcopy' WHERE CONVERT(nvarchar(128), DATABASEPROPERTYEX(@dbName, N'Recovery')) IN (N'BULK_LOGGED', N'SIMPLE') UNION ALL " +
                                "SELECT N'IsSingleUser' WHERE CONVERT(nvarchar(128), DATABASEPROPERTYEX(@dbName, N'UserAccess')) = N'SINGLE_USER' UNION ALL " +
                                "SELECT N'IsSubscribed' WHERE DATABASEPROPERTYEX(@dbName, N'IsSubscribed') = 1 UNION ALL " +
                                "SELECT N'IsTornPageDetection' WHERE DATABASEPROPERTYEX(@dbName, N'IsTornPageDetectionEnabled') = 1;";
            using (SqlCommand command = new SqlCommand(sqlQueryDbSettings, sqlC))
            {
                // Uses the same null-to-empty binding as the newer path.
                command.Parameters.AddWithValue("@dbName", dbName ?? string.Empty);
                using (SqlDataReader r = command.ExecuteReader())
                {
                    // Every row is visited; each recognised name turns its flag on, unknown names
                    // are ignored, and a name that never appears leaves its flag false.
                    while (r.Read())
                    {
                        // The direct cast throws if the first column is not a string, including
                        // when it is DBNull.
                        var property = (string)r[0];

                        // Names are matched exactly and case-sensitively, and a duplicate simply
                        // sets the same flag again. For example, rows IsReadOnly and IsOffline
                        // make ReadOnly and Offline true and leave every other flag false.
                        if (property == "IsAnsiNullDefault") { ansiNullDefault = true; }
                        else if (property == "IsAnsiNullsEnabled") { ansiNullsEnabled = true; }
                        else if (property == "IsAnsiPaddingEnabled") { ansiPaddingEnabled = true; }
                        else if (property == "IsAnsiWarningsEnabled") { ansiWarningsEnabled = true; }
                        else if (property == "IsArithmeticAbortEnabled") { arithmeticAbortEnabled = true; }
                        else if (property == "IsAutoCreateStatistics") { autoCreateStatistics = true; }
                        else if (property == "IsAutoUpdateStatistics") { autoUpdateStatistics = true; }
                        else if (property == "IsAutoClose") { autoClose = true; }
                        else if (property == "IsAutoShrink") { autoShrink = true; }
                        else if (property == "IsConcatenationOfNullYieldsNull") { concatenationOfNullYieldsNull = true; }
                        else if (property == "IsCloseCursorOnCommitEnabled") { closeCursorOnCommitEnabled = true; }
                        else if (property == "IsDboUseOnly") { dboUseOnly = true; }
                        else if (property == "IsLocalCursorsDefault") { localCursorsDefault = true; }
                        else if (property == "IsMergePublish") { mergePublish = true; }
                        else if (property == "IsNumericRoundAbortEnabled") { numericRoundAbortEnabled = true; }
                        else if (property == "IsOffline") { offline = true; }
                        else if (property == "IsPublished") { published = true; }
                        else if (property == "IsQuotedIdentifier") { quotedIdentifier = true; }
                        else if (property == "IsReadOnly") { readOnly = true; }
                        else if (property == "IsRecursiveTriggers") { recursiveTriggers = true; }
                        else if (property == "IsSelectIntoBulkcopy") { selectIntoBulkcopy = true; }
                        else if (property == "IsSingleUser") { singleUser = true; }
                        else if (property == "IsSubscribed") { subscribed = true; }
                        else if (property == "IsTornPageDetection") { tornPageDetection = true; }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the flags directly from arguments, taken in the same order as the property list,
        /// without contacting a server.
        /// </summary>
        public SqlDbProperties(
            bool pAnsiNullDefault,
            bool pAnsiNullsEnabled,
            bool pAnsiPaddingEnabled,
            bool pAnsiWarningsEnabled,
            bool pArithmeticAbortEnabled,
            bool pAutoCreateStatistics,
            bool pAutoUpdateStatistics,
            bool pAutoClose,
            bool pAutoShrink,
            bool pConcatenationOfNullYieldsNull,
            bool pCloseCursorOnCommitEnabled,
            bool pDboUseOnly,
            bool pLocalCursorsDefault,
            bool pMergePublish,
            bool pNumericRoundAbortEnabled,
            bool pOffline,
            bool pPublished,
            bool pQuotedIdentifier,
            bool pReadOnly,
            bool pRecursiveTriggers,
            bool pSelectIntoBulkcopy,
            bool pSingleUser,
            bool pSubscribed,
            bool pTornPageDetection)
        {
            this.ansiNullDefault = pAnsiNullDefault;
            this.ansiNullsEnabled = pAnsiNullsEnabled;
            this.ansiPaddingEnabled = pAnsiPaddingEnabled;
            this.ansiWarningsEnabled = pAnsiWarningsEnabled;
            this.arithmeticAbortEnabled = pArithmeticAbortEnabled;
            this.autoCreateStatistics = pAutoCreateStatistics;
            this.autoUpdateStatistics = pAutoUpdateStatistics;
            this.autoClose = pAutoClose;
            this.autoShrink = pAutoShrink;
            this.concatenationOfNullYieldsNull = pConcatenationOfNullYieldsNull;
            this.closeCursorOnCommitEnabled = pCloseCursorOnCommitEnabled;
            this.dboUseOnly = pDboUseOnly;
            this.localCursorsDefault = pLocalCursorsDefault;
            this.mergePublish = pMergePublish;
            this.numericRoundAbortEnabled = pNumericRoundAbortEnabled;
            this.offline = pOffline;
            this.published = pPublished;
            this.quotedIdentifier = pQuotedIdentifier;
            this.readOnly = pReadOnly;
            this.recursiveTriggers = pRecursiveTriggers;
            this.selectIntoBulkcopy = pSelectIntoBulkcopy;
            this.singleUser = pSingleUser;
            this.subscribed = pSubscribed;
            this.tornPageDetection = pTornPageDetection;
        }

        /// <summary>
        /// The properties expose the fields read-only; nothing in this class changes a flag after
        /// the constructor returns.
        /// </summary>
        public bool AnsiNullDefault            { get { return ansiNullDefault; } }
        public bool AnsiNullsEnabled           { get { return ansiNullsEnabled; } }
        public bool AnsiPaddingEnabled         { get { return ansiPaddingEnabled; } }
        public bool AnsiWarningsEnabled        { get { return ansiWarningsEnabled; } }
        public bool ArithmeticAbortEnabled     { get { return arithmeticAbortEnabled; } }
        public bool AutoCreateStatistics       { get { return autoCreateStatistics; } }
        public bool AutoUpdateStatistics       { get { return autoUpdateStatistics; } }
        public bool AutoClose                  { get { return autoClose; } }
        public bool AutoShrink                 { get { return autoShrink; } }
        public bool ConcatenationOfNullYieldsNull  { get { return concatenationOfNullYieldsNull; } }
        public bool CloseCursorOnCommitEnabled { get { return closeCursorOnCommitEnabled; } }
        public bool DboUseOnly                 { get { return dboUseOnly; } }
        public bool LocalCursorsDefault        { get { return localCursorsDefault; } }
        public bool MergePublish               { get { return mergePublish; } }
        public bool NumericRoundAbortEnabled   { get { return numericRoundAbortEnabled; } }
        public bool Offline                    { get { return offline; } }
        public bool Published                  { get { return published; } }
        public bool QuotedIdentifier           { get { return quotedIdentifier; } }
        public bool ReadOnly                   { get { return readOnly; } }
        public bool RecursiveTriggers          { get { return recursiveTriggers; } }
        public bool SelectIntoBulkcopy         { get { return selectIntoBulkcopy; } }
        public bool SingleUser                 { get { return singleUser; } }
        public bool Subscribed                 { get { return subscribed; } }
        public bool TornPageDetection          { get { return tornPageDetection; } }
    }
}
