/*
 * Supplies the shared behavior that engine-specific connections build on. It produces SQL text for
 * foreign-key and trigger DDL, procedure and function calls, view selects and keyset-paged WHERE
 * clauses, and it takes the SQL dialect from Engine. WHERE text flows from CreateWhereClause
 * through CombineWhere into CheckForInjection, and a null result means the check failed. Most
 * virtual members are neutral defaults (null, empty, success or pass-through) that engine
 * subclasses replace. SshTunnelMatches compares an open SSH.NET client against the current
 * settings field by field. DisposeAsync disconnects before it releases that client.
 */
using System.Collections.Frozen;
using System.Data;
using System.Data.Common;
using Meta.Cdc;
using Meta.Interfaces;
using Meta.Model;
using Renci.SshNet;
using Util;
using Util.Extensions;
using FluentValidation;
using Microsoft.Extensions.Logging;
using System.Runtime.CompilerServices;
using Meta.Validators.DbConnInfo;
using Constraint = Meta.Model.Constraint;

namespace Meta
{
    public abstract partial class Database : IDatabase, IConnValidation, IAsyncDisposable, ISqlGenerator
    {
        public bool? LocalInfile
        {
            get => localInfile;
            set => localInfile = value;
        }
        
        public int? MaxPacketSize
        {
            get => commandTimeoutOverride;
            set => commandTimeoutOverride = value;
        }

        int IDatabase.MaxPacketSize => MaxPacketSize ?? int.MaxValue;

        public int? CompatibilityLevel
        {
            get => compatibilityLevel;
            set => compatibilityLevel = value;
        }

        #region Check SQL

        /// <summary>
        /// The exception always goes to the debug log. A red "SQL Error" header is added only when
        /// the context has message text, and otherwise the message argument is null.
        /// </summary>
        private void ReportSqlError(ref ExceptionContext context)
        {
            var errMessage = context.Message.HasContent()
                    ? color.Red + "SQL Error: " + color.RegularNoColor + Environment.NewLine + context.Message
                    : null;

            Util.Helper.DebugLog(context.Exception, errMessage, StringResolver.GetString(1332316148));

            // With no message text, nothing reaches the SQL error logger and only the debug trace
            // remains.
            if (!context.Message.HasContent())
                return;

            Logger.LogSqlError(context.Message, context.Exception);
        }

        #endregion Check SQL

        #region ValidateConnection

        /// <summary>
        /// Returns true at once when SSH is off. Otherwise every check must pass: the client is
        /// connected, its first forwarded port is started, bound to localhost and aimed at
        /// parsed.Name2 on port parsed.Index, the client's host, port and user equal the settings,
        /// and its single auth method fits. Any mismatch returns false.
        /// </summary>
        private bool SshTunnelMatches(ConnInfo parameters, ref CursorState parsed)
        {
            if (!Info.UseSsh)
                return true;

            if (sshClient?.IsConnected != true)
                return false;

            // Only the first forwarded port is examined, and it must be a ForwardedPortLocal for
            // the cast to succeed.
            var existingTunnel = (ForwardedPortLocal) sshClient.ForwardedPorts.First();

            // The cast widens the port so it can be compared with parsed.Index. The host strings
            // must be exactly equal.
            var tunnelParamsMatch = existingTunnel.IsStarted
                                    && (long) existingTunnel.Port == parsed.Index
                                    && existingTunnel.BoundHost == "localhost"
                                    && existingTunnel.Host == parsed.Name2;

            if (!tunnelParamsMatch)
                return false;

            var connInfo = sshClient.ConnectionInfo;
            if (connInfo.Host != parameters.SshServer
                || connInfo.Port != Info.SshPort
                || connInfo.Username != parameters.SshUsername)
                return false;

            var authMethods = connInfo.AuthenticationMethods;
            // A client with no auth method or with several is never counted as a match, because
            // only one method is compared with the settings.
            if (authMethods.Count != 1)
                return false;

            switch (authMethods[0])
            {
                // Password auth matches on the user name alone; the password itself is not
                // compared.
                case PasswordAuthenticationMethod pw when pw.Username == parameters.SshUsername:
                    break;
                case PrivateKeyAuthenticationMethod pk when pk.Username == parameters.SshUsername:
                {
                    // A private-key client must carry exactly one key file to be compared.
                    if (pk.KeyFiles.Count != 1)
                        return false;

                    var key1 = pk.KeyFiles.First();
                    // Reads the configured key file from disk on every call.
                    var key2 = new PrivateKeyFile(Info.SshKeyFile);
                    // The two keys are compared by their host key algorithm lists, in order; the
                    // key material is not part of the comparison.
                    if (!key1.HostKeyAlgorithms.SequenceEqual(key2.HostKeyAlgorithms))
                        return false;

                    break;
                }
                default:
                    return false;
            }

            return true;
        }

        #endregion ValidateConnection

        public IEngine Engine => ParentServer.Engine;
        public EngineType? EngineTypeIntermediate
        {
            get => engineType;
            set => engineType = value;
        }
        public ConnInfo          Info                 { get; set; }
        public bool DryRun { get => dryRun; set => dryRun = value; }

        public DbLogger          Logger               => dbLogger;

        /// <summary>
        /// Counts only tables and user data types; triggers are not included.
        /// </summary>
        public virtual int ObjectsCount => TableCount + UserDataTypeCount;

        /// <summary>
        /// Returns null by default, and overrides supply statements to run before a table load. The
        /// counterpart below follows the same pattern for after the load.
        /// </summary>
        public virtual string SqlToRunBeforeLoad(QualifiedName tableName, IEnumerable<TableColumn> columns) => null;

        public virtual string SqlToRunAfterLoad(QualifiedName tableName, IEnumerable<TableColumn> columns) => null;

        public virtual bool LoadSessionSqlIsBatchScoped => false;

        /// <summary>
        /// The default ignores the data type and both flags and returns only the expanded column
        /// name.
        /// </summary>
        public virtual string SqlExpressionColumnStringContent(string columnName, ColumnDataType columnDataType,
            bool targetNotNull = false, bool collate = false)
        {
            return Expanded(columnName);
        }

        /// <summary>
        /// The set is chosen by engine type, so every engine subclass shares one list unless it
        /// overrides this member.
        /// </summary>
        protected virtual FrozenSet<string> ReservedWords => DatabaseReservedWords.Get(Engine.Type);

        public bool IsReservedWord(string word)
        {
            // Uppercases with the invariant culture before the lookup, so the set must hold
            // uppercase entries. A null word throws.
            return ReservedWords.Contains(word.ToUpperInvariant());
        }

        public string RemoveDelimiters(string identifier)
        {
            return identifier.WithoutDelimiters(Engine.OpeningDelimiter, Engine.ClosingDelimiter);
        }

        /// <summary>
        /// Builds a keyset-paging predicate. For trackers k0..kn-1 it emits n parenthesized groups
        /// joined by a separator string. Group i lists keys 0..i-1, each with one operator string
        /// and its value, and then key i with a second operator and its value. With trackers (a,
        /// b), group 0 holds a alone and group 1 holds a then b. It returns the empty string when
        /// there is nothing to filter, and null with injErr set when the injection check fails.
        /// </summary>
        protected virtual string CreateWhereClause(IList<PkValueTracker> trackerList, string globalWhere,
            string localWhere, out string injErr)
        {
            var where = new System.Text.StringBuilder();
            injErr = string.Empty;

            // With no trackers, only the user filters are wrapped between the prefix and suffix
            // strings.
            if (trackerList == null)
            {
                if (string.IsNullOrEmpty(globalWhere) && string.IsNullOrEmpty(localWhere))
                    return string.Empty;

                where.Append(StringResolver.GetString(1332315862));
                where.Append(CombineWhere(globalWhere, localWhere));
                where.Append(StringResolver.GetString(1332332321));

                // Null, not empty, signals rejection, so callers must tell it apart from the empty
                // no-filter result.
                return CheckForInjection(where.ToString(), out injErr) ? null : where.ToString();
            }

            where.Append(StringResolver.GetString(1332315862));

            // User filters come first and are joined to the tracker groups by the same string that
            // CombineWhere places between global and local filters.
            if (!string.IsNullOrEmpty(globalWhere) || !string.IsNullOrEmpty(localWhere))
                where.Append($"{CombineWhere(globalWhere, localWhere)}{StringResolver.GetString(1332315877)}");

            for (var i = 0; i < trackerList.Count; i++)
            {
                where.Append('(');

                // Group i repeats all i earlier keys, so n trackers emit n(n+1)/2 key terms. With
                // 3 trackers that is 1 + 2 + 3 = 6.
                for (var j = 0; j < i; j++)
                    where.Append(Expanded(trackerList[j].KeyName.Name) + StringResolver.GetString(1332332210)
                                 + trackerList[j].ParamValue + StringResolver.GetString(1332332421));

                where.Append($"{Expanded(trackerList[i].KeyName.Name)}{StringResolver.GetString(1332329770)}{trackerList[i].ParamValue}");
                where.Append(')');

                // The separator goes only between groups, never after the last one.
                if (i < trackerList.Count - 1)
                    where.Append(StringResolver.GetString(1332315899));
            }

            where.Append(StringResolver.GetString(1332332321));

            // ParamValue is appended as-is, so the check covers tracker values as well as filter
            // text.
            return CheckForInjection(where.ToString(), out injErr) ? null : where.ToString();
        }

        /// <summary>
        /// Scans once and counts single quotes. A semicolon counts as a statement separator only
        /// when an even number of quotes come before it, which puts it outside a literal. "a =
        /// 'x;y'" passes because its semicolon follows one quote, while "a = 1; b" fails. A doubled
        /// quote adds two and keeps the parity. A null argument throws.
        /// </summary>
        public static bool CheckForInjection(string whereClause, out string injError)
        {
            var quoteCount            = 0;
            var hasStatementSeparator = false;

            for (var i = 0; i < whereClause.Length; i++)
            {
                if (whereClause[i] == '\'')
                    quoteCount++;

                if (whereClause[i] == ';' && quoteCount % 2 == 0)
                    hasStatementSeparator = true;
            }

            // Unbalanced quotes are reported before a separator, so only one error message is ever
            // returned.
            if (quoteCount % 2 != 0)
            {
                injError = StringResolver.GetString(1332315790);
                return true;
            }

            if (hasStatementSeparator)
            {
                injError = StringResolver.GetString(1332316010);
                return true;
            }

            injError = string.Empty;
            return false;
        }

        /// <summary>
        /// When both filters have content, they are wrapped between opening and closing strings
        /// with a joining string between them. When only one has content it is returned unchanged,
        /// and when neither does the result is the empty string.
        /// </summary>
        public static string CombineWhere(string globalWhere, string localWhere)
        {
            if (globalWhere.HasContent() && localWhere.HasContent())
                return $"{StringResolver.GetString(1332343623)}{globalWhere}{StringResolver.GetString(1332315877)}{localWhere}{StringResolver.GetString(1332343647)}";

            if (globalWhere.HasContent())
                return globalWhere;

            if (localWhere.HasContent())
                return localWhere;

            return string.Empty;
        }

        public string Escape(string value) => Engine.Escape(value);

        /// <summary>
        /// Adds one provider parameter per Parameter and runs the command unless DryRun is set. It
        /// then copies Output and InputOutput values back onto the matching Parameter by name. It
        /// returns the ReturnValue parameter's value, or null if there is none.
        /// </summary>
        public object ExecuteProcedure(QualifiedName procName, Parameter[] parameters)
        {
            object returnValue = null;

            using (var cmd = GetCommand(Expanded(procName), 30))
            {
                cmd.CommandType = CommandType.StoredProcedure;

                foreach (var parameter in parameters)
                {
                    var dbParameter = GetParameter(parameter.Name, parameter.Direction,
                        parameter.DataType.ColumnType, parameter.DataType.Precision);
                    dbParameter.Value = parameter.Value;
                    cmd.Parameters.Add(dbParameter);
                }

                Logger.LogTrace(cmd.CommandText);

                // In dry run the copy-back below still runs, so output values are whatever the
                // provider parameters hold without execution.
                if (!DryRun)
                    cmd.ExecuteNonQuery();

                foreach (DbParameter dbParameter in cmd.Parameters)
                {
                    switch (dbParameter.Direction)
                    {
                        case ParameterDirection.Output:
                        case ParameterDirection.InputOutput:
                            // First throws if no Parameter has the provider parameter's name, so
                            // GetParameter must keep the name unchanged.
                            parameters.First(p => p.Name == dbParameter.ParameterName).OutputValue = dbParameter.Value;
                            break;
                        case ParameterDirection.ReturnValue:
                            returnValue = dbParameter.Value;
                            break;
                        case ParameterDirection.Input:
                            break;
                        default:
                            // Any direction outside the four known ones throws.
                            throw new SwitchExpressionException();
                    }
                }
            }

            return returnValue;
        }

        public virtual Task<IDataReader> GetCursorReader(object cursorValue, int timeout = 30)
        {
            // The default treats the cursor value itself as a reader; any other object yields a
            // null reader.
            return Task.FromResult(cursorValue as IDataReader);
        }

        /// <summary>
        /// Values are joined through their string form without SqlValue formatting, so callers must
        /// pass them already written as SQL literals. Null values become empty text.
        /// </summary>
        public virtual string ProcedureCall(QualifiedName name, Parameter[] parameters)
        {
            return StringResolver.GetString(1332315955) + Expanded(name) + StringResolver.GetString(1332331628)
                   + string.Join(StringResolver.GetString(1332343630), parameters.Select(p => p.Value));
        }

        public virtual string FunctionCall(QualifiedName name, Parameter[] parameters, bool returnsDataset,
            bool returnsArray = false)
        {
            var call = Expanded(name) + StringResolver.GetString(1332332328);
            call += string.Join(StringResolver.GetString(1332343630), parameters.Select(p => p.Value));
            call += StringResolver.GetString(1332343647);

            // Returning a dataset or an array selects a different leading string; the argument
            // list is built the same way either way.
            return returnsDataset || returnsArray
                ? StringResolver.GetString(1332316103) + call
                : StringResolver.GetString(1332332489) + call;
        }

        public virtual string SelectFromView(QualifiedName viewName, string selectList, string whereCondition)
        {
            var sql = StringResolver.GetString(1332332489) + selectList + StringResolver.GetString(1332330329)
                      + Expanded(viewName);

            // The condition is appended only when it has non-whitespace text.
            if (!string.IsNullOrWhiteSpace(whereCondition))
                sql = sql + StringResolver.GetString(1332332535) + whereCondition;

            return sql;
        }

        public ISqlGenerator SqlGenerator => this;

        /// <summary>
        /// Scans every table's constraints for foreign keys whose referenced table equals
        /// tableName. The cost is tables times constraints per call.
        /// </summary>
        public QualifiedName[] DependedOnByTables(QualifiedName tableName)
        {
            return Tables
                .Where(t => t.Constraints.Any(c => c.Type == ConstraintType.ForeignKey && c.ForeignTableName == tableName))
                .Select(t => t.Name)
                .ToArray();
        }

        public QualifiedName[] DependsOnTables(QualifiedName tableName)
        {
            var table = FindTable(tableName);

            // An unknown table yields an empty array. Several foreign keys to one table give
            // repeated entries.
            return table?.Constraints
                       .Where(c => c.Type == ConstraintType.ForeignKey)
                       .Select(c => c.ForeignTableName)
                       .ToArray()
                   ?? [];
        }

        /// <summary>
        /// Falls back to 30 when there is no parent server, no connection, or no timeout value set.
        /// </summary>
        private int GetCommandTimeout() => ParentServer?.Connection?.CommandTimeoutSeconds ?? 30;

        public string SqlValue(TableColumn column, object value)
        {
            // Passes ColumnType.Unknown so the engine formats the value from the declared type
            // string.
            return SqlValue(new SimpleDataType(column.DataType, ColumnType.Unknown), column.NotNull, value);
        }

        public virtual string SqlValue(SimpleDataType dataType, bool notNull, object value)
        {
            return Engine.SqlValue(dataType, notNull, value);
        }

        /// <summary>
        /// Names parameters with a fixed prefix and a 1-based index. ("x", "y") gives prefix1 and
        /// prefix2, both typed TEXT.
        /// </summary>
        public static (string, object, ColumnType)[] TextParams(params string[] parameters)
        {
            var result = new (string, object, ColumnType)[parameters.Length];

            for (var i = 0; i < parameters.Length; i++)
                result[i] = ($"{StringResolver.GetString(1332316140)}{i + 1}", parameters[i], ColumnType.TEXT);

            return result;
        }

        /// <summary>
        /// Uses the same naming as TextParams, with every value typed I4.
        /// </summary>
        public static (string, object, ColumnType)[] IntParams(params int[] parameters)
        {
            var result = new (string, object, ColumnType)[parameters.Length];

            for (var i = 0; i < parameters.Length; i++)
                result[i] = ($"{StringResolver.GetString(1332316140)}{i + 1}", parameters[i], ColumnType.I4);

            return result;
        }

        private string DescribeConnection() => $"{Engine.Type}{StringResolver.GetString(1332326976)}{Description}";

        private bool IsDelimitedIdentifier(ref ErrorContext context)
        {
            // True only for a message of at least two characters that starts with the opening
            // delimiter and ends with the closing one. A null message gives false.
            if (context.Message?.Length >= 2 && context.Message[0] == Engine.OpeningDelimiter)
                return context.Message[^1] == Engine.ClosingDelimiter;

            return false;
        }

        /// <summary>
        /// Returns true unless the identifier is a plain word, which means it starts with a letter
        /// and holds only letters, digits and underscores, with no delimiter or whitespace
        /// characters. A plain word still needs quoting when it is reserved. "order_id" gives
        /// false, "2col" and "a b" give true, and a reserved word such as "SELECT" gives true.
        /// </summary>
        private bool NeedsQuoting(ref ErrorContext context)
        {
            var identifier = context.Message;

            if (!string.IsNullOrWhiteSpace(identifier)
                && char.IsLetter(identifier[0])
                && identifier.IndexOfAny(Engine.DelimiterCharacters) < 0
                && identifier.IndexOf(Engine.OpeningDelimiter) <= 0
                && (identifier.IndexOf(Engine.ClosingDelimiter) <= -1
                    || identifier.IndexOf(Engine.ClosingDelimiter) >= identifier.Length - 1)
                && identifier.IndexOfAny(Engine.WhitespaceCharacters) < 0
                && !identifier.Any(c => c != '_' && !char.IsLetterOrDigit(c)))
                return IsReservedWord(identifier);

            return true;
        }

        private QualifiedName ApplyDatabaseAlias(QualifiedName name) => name.WithDatabaseAlias(Name.DatabaseAlias);

        private void AddTableToMetadata(QualifiedName name) => Metadata.AddTable(name);

        /// <summary>
        /// Builds the stored definition from the create DDL, passing null as the second argument.
        /// </summary>
        private void AssignUserDataTypeDefinition(UserDataType userDataType)
        {
            userDataType.Definition = UserDataTypeDdlCreate(userDataType, null);
        }

        /// <summary>
        /// Returns statements ordered from the most complete form to the plain one. With both
        /// actions set it gives 4: both, update only, delete only, and plain. With one action it
        /// gives that action plus plain, and with neither only plain. Each statement starts with
        /// the same ALTER TABLE ... ADD prefix.
        /// </summary>
        public virtual string[] ForeignKeySql(QualifiedName tableName, Constraint constraint)
        {
            var goOneLiner = $"ALTER TABLE {Expanded(tableName)} ADD ";
            var list       = new List<string>();

            if (constraint.UpdateAction != ForeignKeyAction.NoAction && constraint.DeleteAction != ForeignKeyAction.NoAction)
            {
                list.Add(goOneLiner + constraint.Ddl(this, true).Trim().TrimEnd(','));
                // SQL Server allows for cascade update and cascade delete independently
                list.Add(goOneLiner + constraint.Ddl(this, true, false).Trim().TrimEnd(','));
                list.Add(goOneLiner + constraint.Ddl(this, false, true).Trim().TrimEnd(','));
                list.Add(goOneLiner + constraint.Ddl(this, false).Trim().TrimEnd(','));
            }
            else if (constraint.UpdateAction != ForeignKeyAction.NoAction)
            {
                list.Add(goOneLiner + constraint.Ddl(this, true, false).Trim().TrimEnd(','));
                list.Add(goOneLiner + constraint.Ddl(this, false).Trim().TrimEnd(','));
            }
            else if (constraint.DeleteAction != ForeignKeyAction.NoAction)
            {
                list.Add(goOneLiner + constraint.Ddl(this, false, true).Trim().TrimEnd(','));
                list.Add(goOneLiner + constraint.Ddl(this, false).Trim().TrimEnd(','));
            }
            else
            {
                list.Add(goOneLiner + constraint.Ddl(this, false).Trim().TrimEnd(','));
            }

            return list.ToArray();
        }

        protected void DumpTableForeignKeys(Table table)
        {
            var b = new System.Text.StringBuilder();
            // Runs ForeignKeySql for every constraint whatever its type, and writes each statement
            // as a SQL comment line to the trace log.
            b.AppendLine($"-- ForeignKeys of table {table.Name}{StringResolver.GetString(1332315672)}");

            foreach (var constraint in table.Constraints)
                b.AppendLine("-- " + string.Join(Environment.NewLine + "-- ", ForeignKeySql(table.Name, constraint)));

            Logger.LogTrace(b.ToString());
        }

        public virtual string AddTableConstraintDdl(QualifiedName tableName, Constraint constraint)
        {
            var b = new System.Text.StringBuilder();

            // Always emits the FOREIGN KEY form whatever the constraint type. Column lists are
            // joined as stored and not expanded, and the text ends with the statement delimiter
            // and a newline.
            b.AppendLine($"ALTER TABLE {Expanded(tableName)} ADD "
                         + $" CONSTRAINT {Expanded(constraint.Name.Name)}"
                         + $" FOREIGN KEY ({string.Join(", ", constraint.Columns)})"
                         + $" REFERENCES {Expanded(constraint.ForeignTableName)}"
                         + $" ({string.Join(", ", constraint.ForeignColumns)}){Engine.StatementDelimiter}");

            return b.ToString();
        }

        public virtual string DropTableConstraintDdl(QualifiedName tableName, Constraint constraint)
        {
            // Delegates by the bare constraint name, so overriding the string overload changes
            // both.
            return DropTableConstraintDdl(tableName, constraint.Name.Name);
        }

        /// <summary>
        /// The default schema consists of 'DROP CONSTRAINT', but the syntax
        /// varies slightly on a couple of engines (notably, MySQL)
        /// </summary>
        public virtual string DropTableConstraintDdl(QualifiedName tableName, string constrinatName)
        {
            return $"ALTER TABLE {Expanded(tableName)} DROP CONSTRAINT {Expanded(constrinatName)}{Engine.StatementDelimiter}";
        }

        /// <summary>
        /// Database engines which generate default constraint names
        /// with random abstract names on table creations, need to
        /// overwrite this with a searching mechanism for these names.
        /// For example: to retrieve a column's default constraint name
        /// for some SQL Server database, you need just to run a query
        /// on 'sys.default_constraints' system table object.
        /// <param name="tblName">The table name</param>
        /// <param name="column">Column, whose its default expression is under the modification</param>
        /// <returns></returns>
        public virtual string GetDefaultConstraintName(QualifiedName tblName, TableColumn column)
        {
            return string.Empty;
        }

        public virtual Task<Result> ConstraintCreate(Constraint constraint)
        {
            // By default no work is done and success is reported.
            return Result.SuccessfulTask;
        }

        #region Trigger methods

        /// <summary>
        /// Trigger storage and lookup all delegate to Metadata; only the DDL helpers below are
        /// engine-specific.
        /// </summary>
        public IEnumerable<Trigger> Triggers   => Metadata.Triggers;
        public int                  TriggerCount => Metadata.TriggerCount;

        public void AddTrigger(Trigger o) => Metadata.AddTrigger(o);

        public Trigger AddTrigger(QualifiedName qualifiedName, DateTime createDate, DateTime modifyDate)
        {
            return Metadata.AddTrigger(qualifiedName, createDate, modifyDate);
        }

        public Trigger AddTrigger(QualifiedName qualifiedName) => Metadata.AddTrigger(qualifiedName);

        protected void ClearTriggers() => Metadata.ClearTriggers();

        public Trigger FindTrigger(QualifiedName name) => Metadata.FindTrigger(name);

        public virtual string DropTriggerDdl(QualifiedName triggerName)
        {
            // Base syntax with the expanded name and the engine's statement delimiter; the Trigger
            // overload forwards to this one.
            return "DROP TRIGGER " + Expanded(triggerName) + Engine.StatementDelimiter;
        }

        public virtual string DropTriggerDdl(Trigger trigger)
        {
            return DropTriggerDdl(trigger.Name);
        }

        public virtual (QualifiedName Table, string Column)[] DetectIncrementsFromTriggers()
        {
            // The default detects no increments and returns an empty array.
            return [];
        }

        public virtual string FormatTriggerActivation(TriggerActivates[] activatesOn)
        {
            // Joins each activation's text form with a comma and a space, keeping the order given.
            return string.Join(", ", activatesOn.Select(x => Trigger.StrActivates(x)));
        }

        #endregion

        public virtual UserDataType FindUserDataType(QualifiedName typeName)
        {
            // A null type or one without a name returns null without a lookup.
            if (typeName == null || !typeName.Name.HasContent()) return null;

            // The database alias is removed first, so alias-qualified names match stored entries.
            return Metadata.FindUserDataType(typeName.WithoutDatabaseAlias());
        }

        public virtual int GetIngestionParallelism()
        {
            // The default of 1 means a single ingestion stream unless an engine overrides it.
            return 1;
        }

        public virtual (int, int) GetIngestionTableSlices()
        {
            // Leaves one processor free: an 8-core machine gives (7, 128) and a single-core
            // machine gives (0, 128).
            return (Environment.ProcessorCount - 1, 128);
        }

        /// <summary>
        /// Message collection is a no-op by default. CollectMessages then returns null, not an
        /// empty array.
        /// </summary>
        public virtual void StartCollectingMessages()
        {
        }

        public virtual void StopCollectingMessages()
        {
        }

        public virtual string[] CollectMessages()
        {
            return null;
        }

        /// <summary>
        /// Lists every table in schema "sdk" whose name does not contain "connection" and dumps its
        /// level, message and sql rows, ordered by time_of. The output goes to sdk_log_target.log
        /// or sdk_log_source.log in folderPath, and an existing file is overwritten.
        /// </summary>
        public virtual async Task WriteReport(string folderPath, bool isTarget)
        {
            await using var fs = new StreamWriter(Path.Combine(folderPath,
                (isTarget ? "sdk_log_target" : "sdk_log_source") + ".log"));

            // columns: level, message
            var txt = ExecuteDataTable(@"
SELECT table_name FROM information_schema.tables WHERE lower(table_schema) = 'sdk' AND lower(table_name) NOT LIKE '%connection%'
");

            foreach (DataRow dr in txt.Rows)
            {
                // The returned name may be schema-qualified. It is split and rebuilt so Expanded
                // delimits schema and table separately.
                var name = Meta.QualifiedName.CreateFromParts((string)dr[0]);
                var qname = Expanded(new QualifiedName(name.Parent, name.Name));
                var dt = ExecuteDataTable(@"SELECT ""level"" level, message, sql FROM " + qname + @" order by time_of");
                await fs.WriteAsync($"----------------------------\n--  TABLE {name.Name}\n\n");
                foreach (DataRow dr2 in dt.Rows)
                {
                    var l = (string)dr2[0];
                    var m = (string)dr2[1];
                    var s = (string)dr2[2];
                    
                    // ERROR rows with a message print only the level and message, and the sql text
                    // is dropped. Other rows include the sql text when it is not empty.
                    if(l == "ERROR" && m!="")
                        await fs.WriteAsync($"{l}: {m}\n\n");
                    else if (s != "")
                        await fs.WriteAsync($"{l}: {m}: {s}\n\n");
                    else
                        await fs.WriteAsync($"{l}: {m}\n\n");
                }
            }

            // The footer stamps local time, converted from UTC.
            await fs.WriteAsync($"-- Written {DateTime.UtcNow.ToLocalTime():yyyy-MM-dd HH:mm}\n");

            await fs.FlushAsync();
            await fs.DisposeAsync();
        }

        public virtual ICdcTarget GetCdcTarget(CdcTargetTableInfo[]? tableInfos)
        {
            // Non-relational connections have no default CDC target and throw.
            if (!IsRelational)
                throw new NotSupportedException();

            // Relational engines get the ANSI CDC target unless they override this method.
            return CdcTargetAnsi.GetNew(this, tableInfos);
        }
        
        // EntitySetOptions
        public virtual Task<Result> ConversionStart(Table[] tables)
        {
            return Result.SuccessfulTask;
        }

        /// <summary>
        /// The default does no work at conversion end and reports success.
        /// </summary>
        public virtual Task<Result> ConversionFinish(IDatabase[] sourceDbs, string optionsString,
            CancellationToken cancellation)
        {
            return Result.SuccessfulTask;
        }

        #region Object loader methods

        /// <summary>
        /// Callback to report data-type range violations. Each DBE should invoke this for every value
        /// that is adjusted because the source value falls outside the target column's valid range.
        /// Signature: (ColumnInfo: string, Violation: string).
        /// Example: _connection.GetValueReportWarning?.Invoke("column_name (source_type -> target_type)", "out of RANGE");
        /// </summary>
        public Action<string, string> GetValueReportWarning { get => ReportWarning; set => ReportWarning = value; }

        /// <summary>
        /// The default returns the provider's raw value, and precision is ignored. Overrides
        /// convert values per column type.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        public virtual object GetValueSource(IDataReader reader, int fieldIndex, ColumnType columnType, int? precision = null)
        {
            return reader.GetValue(fieldIndex);
        }
        
        /// <summary>
        /// Pass-through hook for preparing target-side data before GetValueTarget.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]         
        public virtual object GetValueTargetPrepare(object data, ColumnType columnType)
        {
            return data;
        }
        
        /// <summary>
        /// The default applies no range or null handling and never calls GetValueReportWarning.
        /// </summary>
        [MethodImpl(MethodImplOptions.AggressiveInlining)]         
        public virtual object GetValueTarget(object data, ColumnType columnType, bool notNull, int? precision = null)
        {
            return data;
        }

        #endregion

        Result IConnValidation.ValidateParametersInternal(ConnectionSide p)
        {
            // Validates Info with rules chosen for the given connection side, and maps the
            // validation outcome to a Result.
            var validator = new ConnInfoValidator(p);
            return IConnValidation.AsResult(validator.Validate(Info));
        }

        async Task<Result> IConnValidation.ValidateConnectionInternal(ConnectionSide p)
        {
            try
            {
                // Only an exception counts as failure; the returned value does not affect the
                // result.
                var isOpenIgnore = await ConnectAsync();
            }
            catch (Exception e)
            {
                Logger?.LogSqlError("Could not validate database connection", e);
                // Every failure maps to the same error code, with the exception message as its
                // text.
                return Result.Failure(e.Message, "E_DatabaseConnection");
            }

            return Result.Successful;
        }
        
        
        /// <summary>
        /// Runs the managed cleanup once and then suppresses finalization.
        /// </summary>
        public async ValueTask DisposeAsync()
        {
            await DisposeAsync(true);
            // Suppress finalization.
            GC.SuppressFinalize(this);
        }

        protected virtual ValueTask DisposeAsync(bool disposing)
        {
            // Disconnect runs before the SSH client is disposed, so the database link closes while
            // the tunnel it may use is still open.
            if (disposing)
            {
                // Dispose managed resources.
                Disconnect();
                sshClient?.Dispose();
            }

            return ValueTask.CompletedTask;
        }
    }
}
