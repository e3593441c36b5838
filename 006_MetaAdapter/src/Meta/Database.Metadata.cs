/*
 * Runs SQL against the connected engine and keeps an in-memory picture of the database's schemas,
 * tables, sequences and user data types. Command helpers come in a throwing form and a "safe" form
 * that turns exceptions into a ResultTuple, and DryRun skips execution so that SQL can be produced
 * without touching the server. Identifier helpers decide, name by name, whether delimiters or a
 * case change are needed, guided by Info.IdentifierDelimitation and NameComparisonMode. Every
 * metadata lookup and change goes through the Metadata container. Fetch methods clear the relevant
 * collection first and then fill it from a catalog query, and per-table detail fetching walks the
 * Tables collection afterwards.
 */
using System;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Linq.Expressions;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using FluentValidation.Internal;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Model;
using Util;
using Util.Extensions;
using CasingExtensions = Meta.Extensions.CasingExtensions;

namespace Meta

{
    public abstract partial class Database : Interfaces.IDatabase, IConnValidation, IAsyncDisposable, ISqlGenerator
    {
        /// <summary>
        /// Engine-specific load of the Tables collection; includeViews asks for views as well as
        /// base tables.
        /// </summary>
#if REPEAT_OF_DATABASE_CS // repeat of the abstract Database.FetchTables(bool) in Database.cs, which is built
        public abstract void FetchTables(bool includeViews);
#endif

        /// <summary>
        /// Never throws on command failure: any exception from creating or running the command
        /// becomes a failed ResultTuple.
        /// </summary>
        public async Task<ResultTuple> ExecuteSqlSafeAsync(string sqlCommand, int timeout = 30)
        {
            try
            {
                // In dry-run mode no command is created and success is reported, so generated
                // scripts can be walked through with no side effects on the server.
                if (DryRun)
                    return ResultTuple.Success;
                await using var command = GetCommand(sqlCommand, timeout);
                return await command.ExecuteNonQuerySafeAsync();
            }
            catch (Exception e)
            {
                // FixConnection receives the exception and the SQL before the failure is built,
                // and the statement text is attached to the result so callers can tell which query
                // failed.
                FixConnection(e, sqlCommand);
                return ResultTuple.Failure(e.Message, e, "Query: " + sqlCommand);
            }
        }

        /// <summary>
        /// Uses the 30-second default and binds no parameters.
        /// </summary>
        public object ExecuteScalar(string sqlCommand, int timeout = 30)
        {
            return ExecuteScalar(sqlCommand, null, timeout);
        }

        public virtual object ExecuteScalar(string sqlCommand, CommandParameter[] parameters, int timeout = 30)
        {
            DbCommand command = null;
            try
            {
                // PrepareCommand still runs in dry-run mode; only execution is skipped, and
                // callers get null instead of a value.
                command = PrepareCommand(sqlCommand, timeout, parameters);
                return DryRun ? null : command.ExecuteScalar();
            }
            catch (Exception e)
            {
                FixConnection(e, sqlCommand);
                // A bare throw rethrows the original exception with its stack trace after
                // FixConnection has seen it.
                throw;
            }
            finally
            {
                // command is still null when PrepareCommand itself threw, hence the
                // null-conditional dispose.
                command?.Dispose();
            }
        }

        public Task<object> ExecuteScalarAsync(string sqlCommand)
        {
            // Passes a timeout of 0 rather than the 30 used by the other overloads; PrepareCommand
            // decides what 0 means.
            return ExecuteScalarAsync(sqlCommand, 0);
        }

        public Task<object> ExecuteScalarAsync(string sqlCommand, int timeout)
        {
            return ExecuteScalarAsync(sqlCommand, null, timeout);
        }

        public virtual async Task<object> ExecuteScalarAsync(string sqlCommand, CommandParameter[] parameters, int timeout = 30)
        {
            // There is no catch here, so exceptions propagate without FixConnection being called,
            // unlike the synchronous overload.
            await using var command = PrepareCommand(sqlCommand, timeout, parameters);
            return DryRun ? null : await command.ExecuteScalarAsync();
        }

        public (ResultTuple, object?) ExecuteScalarSafe(string sqlCommand, int timeout = 30)
        {
            try
            {
                // ExecuteScalar calls FixConnection and rethrows, so by the time this catch runs
                // the connection handling has already happened.
                var result = ExecuteScalar(sqlCommand, null, timeout);
                return (ResultTuple.Success, result);
            }
            catch (Exception e)
            {
                return (ResultTuple.Failure(e.Message, e, "Query"), null);
            }
        }

        public async Task<(ResultTuple, object?)> ExecuteScalarSafeAsync(string sqlCommand, int timeout = 30)
        {
            try
            {
                // The async overload has no FixConnection step, so a failure here reaches the
                // catch directly.
                var result = await ExecuteScalarAsync(sqlCommand, null, timeout);
                return (ResultTuple.Success, result);
            }
            catch (Exception e)
            {
                return (ResultTuple.Failure(e.Message, e, $"Query: {sqlCommand}"), null);
            }
        }

        public QualifiedName Name
        {
            get => databaseName;
            set => databaseName = value;
        }

        public virtual string BasicDescription => Name.AliasedNameBasic;

        public string Description
        {
            get
            {
                // With SSH the tunnel endpoint is prefixed, e.g. user "ops", server "gateway",
                // port 22 gives "ops@gateway:22:" followed by BasicDescription.
                if (Info.UseSsh)
                    return $"{Info.SshUsername}@{Info.SshServer}:{Info.SshPort}:{BasicDescription}";
                return BasicDescription;
            }
        }

        public string CustomDescription
        {
            get => customDescriptionText;
            set => customDescriptionText = value;
        }

        public string Owner
        {
            get => ownerName;
            set => ownerName = value;
        }

        public string CreationDate
        {
            get => catalog;
            set => catalog = value;
        }

        public string Collation
        {
            get => collation;
            set => collation = value;
        }

        public string Size
        {
            get => encoding;
            set => encoding = value;
        }

        public bool IsSameAs(IDatabase other)
        {
            if (other == null)
                return false;
            if (this == other)
                return true;
            // Reference equality short-circuits; otherwise both the name and the parent server
            // must match, and null never matches.
            return Name == other.Name && ParentServer.IsSameAs(other.ParentServer);
        }

        /// <summary>
        /// If the value provided has delimiters, return as is
        /// </summary>
        /// <returns>A value with delimiters added </returns>
        public virtual string Expanded(string value)
        {
            // Names that ShouldExpand rejects are returned unchanged; the rest are wrapped in the
            // engine's opening and closing delimiters.
            if (!ShouldExpand(value))
                return value;

            return QualifiedName.AlwaysDelimited(value, Engine.OpeningDelimiter, Engine.ClosingDelimiter);
        }

        /// <summary>
        /// If the value provided has delimiters, return as is
        /// </summary>
        /// <returns>A value with delimiters added </returns>
        [return: System.Diagnostics.CodeAnalysis.NotNullIfNotNull("value")]
        public virtual string Expanded(QualifiedName value)
        {
            if (value == null)
                return null;
            // A null Info counts as delimitation enabled; when it is disabled the name is rendered
            // with ToString and no quoting at all.
            if (!(Info?.IdentifierDelimitation ?? true))
                return value.ToString();
            if (value.HasParent())
            {
                // The with-expression makes a modified copy, so the caller's QualifiedName keeps
                // its original quoting flags; parent quoting is only decided when there is a
                // parent.
                var modified = value.WithParentQuoted(ShouldExpand(value.Parent));
                value = modified;
            }

            // The name part's quoting is always recomputed from ShouldExpand, whatever flag the
            // incoming value carried.
            var modified2 = value.WithNameQuoted(ShouldExpand(value.Name));
            value = modified2;

            return value.Expanded(Engine.OpeningDelimiter, Engine.ClosingDelimiter, ReservedWords);
        }

        /// <summary>
        /// If the table name provided has delimiters, return as is
        /// </summary>
        /// <returns>A value with delimiters added </returns>
        public string Expanded(ObjectName value)
        {
            // The object's schema becomes the parent part of the qualified name.
            return Expanded(new QualifiedName(value.Schema, value.Name));
        }

        /// <summary>
        /// If the names provided have delimiters, return as is
        /// </summary>
        /// <returns>A value with delimiters added </returns>
        public string Expanded(IEnumerable<string> names)
        {
            // A null list yields null rather than an empty string; names are joined with bare
            // commas and no spaces.
            if (names == null)
                return null;
            return string.Join(",", names.Select(Expanded));
        }

        public string Expanded(string[] names)
        {
            return string.Join(",", names.Select(Expanded));
        }

        protected virtual bool ShouldExpand(string name)
        {
            // All three must hold: delimitation is on (a null Info counts as on), the name is not
            // already delimited, and it either needs quoting or is case-sensitive under the
            // current comparison mode.
            var context = new ErrorContext { Message = name };
            return (Info?.IdentifierDelimitation ?? true) && !IsDelimitedIdentifier(ref context) && (NeedsQuoting(ref context) || IsCaseSensitiveIdentifier(name)) ;
        }

        public QualifiedName Sanitized(QualifiedName name, int maxIdentifierLength = -1)
        {
            // DefaultSchema is handed to the engine together with the name; -1 is the value passed
            // through when the caller gives no length.
            return Engine.Sanitized(name, DefaultSchema, maxIdentifierLength);
        }

        public string Sanitized(string name, int maxIdentifierLength = -1, MetadataObjectType? metaType = null)
        {
            return Engine.Sanitized(name, maxIdentifierLength, metaType);
        }


        /// <summary>
        /// Returns true when the provided identifier would share the same rendered name with another identifier value with different casing
        /// </summary>
        public bool IsCaseSensitiveIdentifier(string name)
        {
            // Wraps the text as a single-part name and reads back the NameQuoted flag that
            // ParsedCaseSensitivity computes for this database's comparison mode.
            return QualifiedName.ParsedCaseSensitivity(new QualifiedName(name, false), NameComparisonMode).NameQuoted; 
        }

        /// <summary>
        /// Identifier comparison behavior for this database.
        /// Engines such as Firebird can have a client/driver setting that changes casing behavior.
        /// </summary>
        public virtual IdentifierComparisonMode NameComparisonMode
        {
            get => comparisonMode;
            set => comparisonMode = value;
        }

        /// <summary>
        /// Only CasingMode.Default consults the comparison mode and preserveCaseByDefault. E.g.
        /// "OrderLine" under UppercasedInsensitive becomes "ORDERLINE" unless preserve is true, and
        /// AlwaysSensitive always keeps it; every explicit mode ignores both inputs.
        /// </summary>
        public static string ApplyCasing(string name, bool preserveCaseByDefault, CasingMode casing, IdentifierComparisonMode comparisonMode)
        {
            return casing switch
            {
                CasingMode.Default => comparisonMode switch
                {
                    IdentifierComparisonMode.AlwaysInsensitive => preserveCaseByDefault ? name : name.ToLowerInvariant(),
                    IdentifierComparisonMode.AlwaysSensitive => name,
                    IdentifierComparisonMode.LowercasedInsensitive => preserveCaseByDefault ? name : name.ToLowerInvariant(),
                    IdentifierComparisonMode.UppercasedInsensitive => preserveCaseByDefault ? name : name.ToUpperInvariant(),
                },
                CasingMode.Uppercase => name.ToUpperInvariant(),
                CasingMode.Lowercase => name.ToLowerInvariant(),
                CasingMode.Unchanged => name,
                CasingMode.PascalSnake => name.ToPascalSnake(),
                CasingMode.SnakeCase => name.ToSnakeCase(),
                CasingMode.CamelCase => name.ToCamelCase(),
                CasingMode.PascalCase => name.ToPascalCase(),
                CasingMode.ScreamingSnake => name.ToScreamingSnake(),
                _ => name,
            };
        }

        public virtual string ApplyCasing(string name, bool preserveCaseByDefault, CasingMode casing)
        {
            return ApplyCasing(name, preserveCaseByDefault, casing, NameComparisonMode);
        }

        public virtual QualifiedName ApplyCasing(QualifiedName name, CasingMode casing)
        {
            // In Default mode each part's quoted flag is used as its preserve flag, so quoted
            // parts keep their case and unquoted parts fold per the comparison mode; other modes
            // go through ToCasing.
            var cased = casing == CasingMode.Default
                ? new QualifiedName(
                    ApplyCasing(name.Parent, name.ParentQuoted, casing),
                    ApplyCasing(name.Name, name.NameQuoted, casing)
                )
                : name.ToCasing(casing);

            // Quoting flags are recomputed after casing, because the changed text may now need, or
            // no longer need, delimiters.
            return QualifiedName.ParsedCaseSensitivity(cased, NameComparisonMode);
        }

        public QualifiedName ParseName(string expandedName)
        {
            // Inverse of Expanded: splits a delimited, possibly schema-qualified string using the
            // engine's delimiters.
            return QualifiedName.Parse(expandedName, Engine.OpeningDelimiter, Engine.ClosingDelimiter);
        }

        public MetadataContainer Metadata => metadataContainer;

        private void SetMetadata(MetadataContainer metadata)
        {
            metadataContainer = metadata;
        }

        public IEnumerable<Interfaces.IDatabaseObject> DatabaseObjects => Metadata.DatabaseObjects;
        public bool MetadataFetched
        {
            get => metadataFetched;
            set => metadataFetched = value;
        }

        /// <summary>
        /// Call to fetch the metadata for this database, inclusive of the database objects normally provided by ReadTableMetadata method in the base class
        /// </summary>
        public virtual Task ReadMetadataAsync(Action<MetadataFetchStatus> callback, CancellationToken token)
        {
            // The base only loads table metadata; engines override this to also load their other
            // object kinds.
            return ReadTableMetadataAsync(callback, token);
        }
        
        /// <summary>
        /// Call to fetch the metadata for tables in this database
        /// </summary>
        public virtual Task ReadTableMetadataAsync(Action<MetadataFetchStatus> callback, CancellationToken token)
        {
            // No-op in the base, so an engine without an override reports completion immediately
            // with no tables read.
            return Task.CompletedTask;
        }

        public void UseMetadataFrom(IDatabase database)
        {
            // Adopts the other database's container instead of reading the catalog; later lookups
            // on this instance go through that container.
            SetMetadata(database.Metadata);
        }

        protected virtual string SchemasSystem => null;

        public virtual string DefaultSchema
        {
            get => defaultSchemaName;
            protected set => defaultSchemaName = value;
        }

        public IEnumerable<Model.Schema> Schemas => Metadata.Schemas;

        public IEnumerable<string> SchemaNames => Schemas.Select(a => a.Name.Name);

        /// <summary>
        /// Yields each distinct schema named by a schema-qualified table; unqualified tables
        /// contribute nothing.
        /// </summary>
        protected IEnumerable<string> SchemasUsedByTables =>
            TableNames.Where(a => a.HasParent()).Select(a => a.Parent).Distinct();
        
        /// <summary>
        /// Reads all schemas into database
        /// </summary>
        public virtual void FetchSchemas()
        {
        }

        public bool FetchSchemas(string sql)
        {
            // Schemas are cleared before the query runs, so old entries are gone even if the query
            // then fails.
            ClearSchemas();
            // Stays -1 until the reader callback resolves the "Name" column, which the record
            // callback then reads, so the query must expose a column with that name.
            var ordinal = -1;
            return ProcessRecordsSafe(sql,
                record =>
                {
                    var name = record[ordinal].ToNullableString()?.Trim();
                    // Values are trimmed first, and null or blank names are skipped.
                    if (name.HasContent())
                        AddSchema(name);
                },
                reader => {ordinal = reader.GetOrdinal("Name");});
        }

        public Model.Schema FindSchema(string schemaName)
        {
            return Metadata.FindSchema(schemaName);
        }

        public virtual bool SchemaExists(string schemaName)
        {
            return Metadata.FindSchema(schemaName) != null;
        }

        public Model.Schema AddSchema([System.Diagnostics.CodeAnalysis.AllowNull] string schemaName)
        {
            var schema = new Model.Schema(schemaName);
            AddSchema(schema);
            return schema;
        }

        public void AddSchema(Model.Schema schema)
        {
            Metadata.AddSchema(schema);
        }

        public void AddSchemas(IEnumerable<string> schemaNames)
        {
            // A null sequence is ignored rather than treated as an error.
            if (schemaNames != null)
                schemaNames.ForEach(key => AddSchema(key));
        }

        public void AddSchemas(IEnumerable<Model.Schema> schemas)
        {
            if (schemas != null)
                schemas.ForEach(value => AddSchema(value));
        }

        public void ClearSchemas()
        {
            Metadata.ClearSchemas();
        }

        public virtual string SchemaSql(string schema)
        {
            // Default catalog query; the schema name goes through Expanded, so it is only
            // delimited when ShouldExpand says so. Engines override this.
            return "SELECT name, Comment FROM system.schemas WHERE name = " + Expanded(schema) + Engine.StatementDelimiter;
        }

        public virtual string CreateSchemaDdlIfNotExists(string schemaName)
        {
            return string.Empty;
        }


        protected static string SanitizeSchemaInclude(string includeSchemas)
        {
            if (includeSchemas.IsNullOrWhiteSpace())
                return null;
            // Example: "dbo; sales" loses its space to give "dbo;sales", ';' becomes ',' to give
            // "dbo,sales", then each ',' becomes "','" to give "dbo','sales". Quote, bracket and
            // brace characters are removed first so they do not end up inside the generated
            // literals.
            return includeSchemas.Replace(" ", string.Empty)
                .Replace("'", string.Empty)
                .Replace("\"", string.Empty)
                .Replace("[", string.Empty)
                .Replace("]", string.Empty)
                .Replace("{", string.Empty)
                .Replace("}", string.Empty)
                .Replace(";", ",")
                .Replace(",", "','")
                .Trim(',');
        }

        protected string SchemaIncludeFilter(string schemaColumn = "table_schema")
        {
            if (Info.IncludeSystemTableOwners.IsNullOrWhiteSpace())
                return null;
            // Continuing the example, this wraps the result as 'dbo','sales' and produces " and
            // table_schema in ('dbo','sales')"; a blank setting returns null so callers can append
            // the result unconditionally.
            var owners = $"'{SanitizeSchemaInclude(Info.IncludeSystemTableOwners)}'";
            return " and " + schemaColumn + " in (" + owners + ")";
        }

        protected string SchemaSystemFilter(string schemaColumn = "table_schema")
        {
            if (!SchemasSystem.HasContent())
                return null;
            // SchemasSystem is placed between single quotes as it stands, so a value listing
            // several schemas must carry its own "','" separators, e.g. "sys','info" gives not
            // in('sys','info').
            return " and " + schemaColumn + $" not in('{SchemasSystem}')";
        }

        public virtual string ObjectSchema(QualifiedName name)
        {
            // Falls back to DefaultSchema when the name is unqualified, and also when the engine
            // has no schemas even though the name has a parent.
            return name.HasParent() && Engine.SupportsSchemas ? name.Parent : DefaultSchema;
        }

        public IEnumerable<UserDataType> UserDataTypes => Metadata.UserDataTypes;
        public int UserDataTypeCount => Metadata.UserDataTypeCount;

        public UserDataType UserDataTypeFind(QualifiedName name)
        {
            return Metadata.FindUserDataType(name);
        }

        public void AddUserDataType(UserDataType userDataType)
        {
            Metadata.AddUserDataType(userDataType);
        }

        public UserDataType AddUserDataType(QualifiedName pTypeName, ColumnType baseType, int pPrecision, int pScale, bool pNullable)
        {
            return Metadata.AddUserDataType(pTypeName, baseType, pPrecision, pScale, pNullable);
        }

        public void ClearUserDataTypes()
        {
            Metadata.ClearUserDataTypes();
        }


        /// <summary>
        /// Fetches all user defined data types and all properties
        /// </summary>
        public virtual void FetchUserDataTypes()
        {
        }

        /// <summary>
        /// Null in the base means the engine produces no DDL for user data types; the create
        /// variant below behaves the same.
        /// </summary>
        public virtual string UserDataTypeDdlDrop(UserDataType item, QualifiedName nameOverride = null)
        {
            return null;
        }

        public virtual string UserDataTypeDdlCreate(UserDataType item, QualifiedName nameOverride = null)
        {
            return null;
        }

        public IEnumerable<Sequence> Sequences => Metadata.Sequences;
        public int SequenceCount => Metadata.SequenceCount;

        public Sequence SequenceFind(QualifiedName name)
        {
            return Metadata.FindSequence(name);
        }

        public void SequenceAdd(Sequence item)
        {
            Metadata.AddSequence(item);
        }

        public Sequence SequenceAdd(QualifiedName name)
        {
            var value = new Sequence(name);
            SequenceAdd(value);
            return value;
        }


        public void SequencesClear()
        {
            Metadata.ClearSequences();
        }

        public virtual Task FetchSequences()
        {
            return Task.CompletedTask;
        }

        public virtual string SequenceDdlCreate(Sequence item, QualifiedName nameOverride = null)
        {
            return null;
        }


        public virtual string SequenceDdlDrop(QualifiedName name, QualifiedName nameOverride = null)
        {
            // nameOverride takes precedence, so an object can be dropped under a different name
            // than its metadata entry.
            return "DROP SEQUENCE " + Expanded(nameOverride ?? name) + Engine.StatementDelimiter;
        }

        public IEnumerable<Table> Tables => Metadata.Tables;

        public int TableCount => Metadata.TableCount;

        public IEnumerable<QualifiedName> TableNames => Tables.Select(a => a.Name);

        /// <summary>
        /// ApplyDatabaseAlias adds the database alias; FindTable strips it again before lookup, so
        /// these names resolve back to the same tables.
        /// </summary>
        public IEnumerable<QualifiedName> TableNamesAliased => TableNames.Select(ApplyDatabaseAlias);


        public virtual Task<ResultTuple> TableDrop(QualifiedName tableName, int timeout)
        {
            var dropSql = TableDropDdl(tableName);
            // An empty or null DDL counts as success without running anything, so an engine can
            // opt out by returning no DDL.
            return dropSql.HasContent()
                ? ExecuteSqlSafeAsync(dropSql, timeout)
                : ResultTuple.SuccessTask;
        }

        public virtual string TableDropDdl(QualifiedName tableName)
        {
            return "DROP TABLE " + Expanded(tableName) + Engine.StatementDelimiter;
        }

        /// <summary>
        /// Reads all tables into database
        /// </summary>
        public bool FetchTables(string sql, bool hasComment)
        {
            // Tables are cleared before the query, so any table not returned disappears from
            // metadata.
            ClearTables();
            var schemaOrdinal = -1;
            var tableOrdinal = -1;
            var commentOrdinal = -1;
            // TableSchema and TableName are required columns. Comment is resolved with
            // TryGetOrdinal but only read when hasComment is true, so pass true only for queries
            // that return it.
            return ProcessRecordsSafe(sql,
                record =>
                {
                    var item = record[tableOrdinal].ToString();
                    var schema = record[schemaOrdinal].ToString();

                    if (hasComment)
                    {
                        var comment = record[commentOrdinal].ToString();
                        AddTable(new QualifiedName(schema, item), comment);
                    }
                    else
                        AddTable(new QualifiedName(schema, item));
                },
                reader =>
                {
                    schemaOrdinal = reader.GetOrdinal("TableSchema");
                    tableOrdinal = reader.GetOrdinal("TableName");
                    commentOrdinal = reader.TryGetOrdinal("Comment");
                });
        }

        protected void FetchTablesViaInformationSchema()
        {
            ClearTables();
            // The BASE TABLE filter excludes views; the reader is disposed when the method exits.
            using var reader = GetReader("SELECT TABLE_SCHEMA, TABLE_NAME FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_TYPE = 'BASE TABLE'");
            while (reader.Read())
            {
                AddTable(new QualifiedName(reader["TABLE_SCHEMA"].ToString(), reader["TABLE_NAME"].ToString()));
            }
        }

        public void AddTable(Table table)
        {
            Metadata.AddTable(table);
        }

        public Table AddTable(QualifiedName qualifiedName)
        {
            return Metadata.AddTable(qualifiedName);
        }

        public Table AddTable(QualifiedName qualifiedName, string comment)
        {
            var table = Metadata.AddTable(qualifiedName);
            // The comment is set on whichever table instance the container returns for this name.
            table.Comment = comment;
            return table;
        }

        public Table GetOrAddTable(QualifiedName tableName)
        {
            return FindTable(tableName) ?? Metadata.AddTable(tableName);
        }

        public void AddTables(IEnumerable<QualifiedName> tableNames)
        {
            tableNames.ForEach(key => AddTable(key));
        }

        public void RemoveTable(QualifiedName tableName)
        {
            Metadata.RemoveTable(tableName);
        }

        public void ClearTables()
        {
            Metadata.ClearTables();
        }

        public virtual Table FindTable(QualifiedName tableName)
        {
            // A null or blank name returns null without touching the container.
            if (tableName == null || !tableName.Name.HasContent())
                return null;
            // The database alias is stripped first so that names taken from TableNamesAliased
            // still match.
            return Metadata.FindTable(tableName.WithoutDatabaseAlias());
        }

        public Table FindTable([System.Diagnostics.CodeAnalysis.AllowNull] string tableName)
        {
            if (!tableName.HasContent())
                return null;
            return FindTable(new QualifiedName(tableName, false));
        }

        public Table FindTable([System.Diagnostics.CodeAnalysis.AllowNull] string schemaName, [System.Diagnostics.CodeAnalysis.AllowNull] string tableName)
        {
            // Only the table name is required; schemaName may be null or empty.
            if (!tableName.HasContent())
                return null;
            return FindTable(new QualifiedName(schemaName, tableName));
        }

        public Table FindTableExisting(QualifiedName tableName, string parentFallback = null)
        {
            // Tries three lookups in order, an exact match, then parentFallback, then
            // DefaultSchema, and returns the first non-null result.
            return Metadata.FindTableExistingExact(tableName)
                   ?? Metadata.FindTableExisting(tableName, parentFallback)
                   ?? Metadata.FindTableExisting(tableName, DefaultSchema);
        }
        
        public Table FindTableExistingExact(QualifiedName tableName)
        {
            return Metadata.FindTableExistingExact(tableName);
        }

        public virtual string DropTableDdl(QualifiedName tableName)
        {
            return "DROP TABLE " + Expanded(tableName) + Engine.StatementDelimiter;
        }


        protected virtual string TableFilter(QualifiedName tableName, string schemaColumn, string tableColumn)
        {
            // A null name returns null so no filter is appended; otherwise the condition comes
            // from QualifiedName.SqlCondition for this engine, prefixed with " and ".
            return tableName != null ? " and " + tableName.SqlCondition(Engine, schemaColumn, tableColumn) : null;
        }

        /// <summary>
        /// Fetches all of the details for each table in the Tables collection
        /// </summary>
        protected Task<bool> FetchEachTableDetailsAsync(Action<MetadataFetchStatus> callback, CancellationToken token, Action<MetadataFetchError> errorCallback = null)
        {
            // Tables is copied to an array first, so the progress count is fixed for the whole
            // run.
            return FetchTableDetailsAsync(Tables.ToArray(), callback, token, errorCallback);
        }

        /// <summary>
        /// Fetches all of the details for each specified table in the array
        /// </summary>
        public async Task<bool> FetchTableDetailsAsync(Table[] tables, 
            Action<MetadataFetchStatus> callback,
            CancellationToken token, 
            Action<MetadataFetchError> errorCallback)
        {
            ulong n = 0;
            var tableCount = (ulong)tables.Length;
            foreach (var table in tables)
            {
                // Cancellation is checked only between tables; a fetch already in progress is not
                // interrupted here, and false is returned.
                if (token.IsCancellationRequested) 
                    return false;
                // Pre-increment makes progress 1-based: three tables report 1/3, 2/3 and 3/3.
                // callback is invoked without a null check, so it must be supplied.
                callback(new MetadataFetchStatus(this, MetadataFetchStage.Column, table.Name, (int)++n, (int)tableCount));
                try
                {
                    await FetchTableColumnMetadata(table);
                }
                catch (Exception e)
                {
                    // The first failing table ends the loop: the error is logged and passed to the
                    // optional errorCallback, false is returned, and the remaining tables are not
                    // fetched.
                    var error = MetadataFetchError.NewError(MetadataFetchStage.Column, table, e);
                    Util.Helper.DebugLog(nameof(Database), "Error fetching column metadata for table: " + table.Name, e);
                    errorCallback?.Invoke(error);
                    return false;
                }
            }
            return true;
        }

        public virtual ResultTuple DropTableFile(QualifiedName tableName)
        {
            // The base refuses the operation, and the message names the current engine.
            return ResultTuple.Failure($"Dropping tables is only available on {Engine} FlatFile databases",
                "NotSupportedProblem");
        }


        public virtual string TableCommentSql(QualifiedName tableName, string comment)
        {
            return string.Empty;
        }

        protected bool SetTableForFetch(QualifiedName tableName, [System.Diagnostics.CodeAnalysis.NotNullWhen(true)] ref Table table, string message)
        {
            // The null-conditional gives a bool?, so only an already-set table with an equal name
            // short-circuits; a null table or a different name falls through to the lookup.
            switch (table?.Name.Equals(tableName))
            {
                case true:
                    return true;
                default:
                    // The lookup overwrites the caller's ref variable, even with null when the
                    // table is not found.
                    table = FindTable(tableName);
                    if (table == null)
                        Util.Helper.DebugLog(Util.Extensions.EnumExtensions.Description(Engine.Type), $"Can not find {tableName} : {message}");
                    break;
            }

            return table != null;
        }

        protected bool TryGetTable(string tableName, [System.Diagnostics.CodeAnalysis.NotNullWhen(true)] out Table table, string errorMessage)
        {
            // Delegates with an empty schema, so the lookup is by table name alone.
            return TryGetTable(string.Empty, tableName, out table, errorMessage);
        }

        protected bool TryGetTable(string tableSchema, string tableName, [System.Diagnostics.CodeAnalysis.NotNullWhen(true)] out Table table, string errorMessage)
        {
            table = FindTable(tableSchema, tableName);
            if (table == null)
                Util.Helper.DebugLog(Util.Extensions.EnumExtensions.Description(Engine.Type), $"Can not find {tableSchema}.{tableName} : {errorMessage}");
            return table != null;
        }

        protected Table FindTableIfNeeded(Table table, string schemaName, string tableName)
        {
            // Comparing with true handles a null table; the table is reused only when its name
            // matches both parts, otherwise it is looked up again.
            return table?.Name.Is(schemaName, tableName) == true
                ? table
                : FindTable(schemaName, tableName);
        }
        
        protected StringBuilder GetTableFilterSql(
            QualifiedName tableName,
            string nameColumn, string schemaColumn = null)
        {
            // Wraps the single name in a one-element array and delegates to the array overload.
            return GetTableFilterSql(new[] { tableName }, nameColumn, schemaColumn);
        }
    }
}
