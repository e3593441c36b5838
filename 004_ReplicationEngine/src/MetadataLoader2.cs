/*
 * Loads one requested section of database metadata and streams it to a ChangeWriter as
 * DatabaseSnapshot messages. LoadMetadataAsync picks the database, builds a base snapshot that
 * holds the tag and the completeness flag, and then dispatches on the section to a local loader.
 * Each loader first fills the IDatabase through Fetch calls and then calls Publish helpers, which
 * read the fetched collections, so every fetch must come before the publish that reads it. All
 * loaders and helpers are local functions that share database, responseBuilder, request,
 * connection and client. Any exception they raise is turned into a failure result.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using MetaAdapter.Base.Model;
using ReplicationEngine.WorkItems.Metadata;
using Util;

public static class MetadataLoader2
{
    private struct TableHolder
    {
        public Table Table;
    }

    /// <summary>
    /// Returns ResultTuple.Success once the chosen loader finishes, even when nothing was written
    /// (an archival target, or a table that was not found). It returns a failure carrying the
    /// exception when any step throws.
    /// </summary>
    public static async Task<ResultTuple> LoadMetadataAsync(WorkItemExecutor connection, SectionReference request, NameOptions options, ChangeWriter client)
    {
        IDatabase database;
        DatabaseSnapshot responseBuilder;

        try
        {
            // A flagged request uses the executor's current database; otherwise the database is
            // looked up by the request's tag.
            database = request.GetIsFlagged() ? connection.CurrentDatabase : connection.GetDatabaseByAlias(request.GetTag());
            var snapshot = new DatabaseSnapshot();
            snapshot.SetDatabaseName(request.GetTag());
            snapshot.SetIsComplete(request.GetIsFlagged());
            responseBuilder = snapshot;

            // Stays null when the request carries no reference; only the two single-table loaders
            // use it.
            var tableName = request.GetReference()?.WithoutDatabaseAlias();

            // A section outside these ten cases makes the switch expression throw
            // SwitchExpressionException, which the catch below turns into a failure. Exceptions
            // from the awaited loaders surface at this await and are caught the same way.
            await (request.GetSection() switch
            {
                MetadataSection.Source => LoadSourceMetadataAsync(false),
                MetadataSection.SourceBasic => LoadSourceMetadataAsync(true),
                MetadataSection.Target => LoadTargetMetadataAsync(false),
                MetadataSection.TargetBasic => LoadTargetMetadataAsync(true),
                MetadataSection.SingleTable => LoadSingleTableAsync(tableName),
                MetadataSection.SingleTableTarget => LoadSingleTableTargetAsync(tableName),
                MetadataSection.Schemas => LoadSchemasAsync(),
                MetadataSection.TableNames => LoadTableNamesAsync(),
                MetadataSection.UserDataTypes => LoadUserDataTypesAsync(),
                MetadataSection.Sequences => LoadSequencesAsync(),
            });
        }
        catch (System.Exception e)
        {
            return ResultTuple.Failure(e, ResourceStrings.GetString(-1948840926));
        }

        return ResultTuple.Success;

        async Task LoadSchemasAsync()
        {
            database.FetchSchemas();
            await PublishSchemasAsync();
        }

        // A true argument (SourceBasic) returns after the four name-level publishes. A false
        // argument also loads columns, indexes, constraints, partitions, trigger increments and
        // distribution policies.
        async Task LoadSourceMetadataAsync(bool includeColumns)
        {
            database.FetchSchemas();
            if (database.SupportsUserDataTypes)
            {
                database.FetchUserDataTypes();
            }

            await database.FetchSequences();
            database.FetchTables(request.GetIsDeferred());

            // The awaits run in sequence, so the writer receives schemas, user types, sequences
            // and table names in that order.
            await PublishSchemasAsync();
            await PublishUserDataTypesAsync();
            await PublishSequencesAsync();
            await PublishTableNamesAsync();

            if (includeColumns)
            {
                return;
            }

            // Columns, indexes, constraints and partitions are read only in bulk. When bulk
            // reading is unsupported this whole block is skipped and only distribution policies
            // follow.
            if (database.CanReadAllMetadataAtOnce)
            {
                database.FetchAllTableColumnsAtOnce();
                if (database.SupportsIndexes)
                {
                    database.FetchAllIndexesAtOnce();
                }

                if (database.SupportsForeignKeys)
                {
                    database.FetchAllConstraintsAtOnce();
                }

                // Partitioning is skipped once the connection reports it is not running. The null
                // argument asks for every table, whereas the single-table path passes one table
                // name.
                if (connection.IsRunning() && database.SupportsPartitions)
                {
                    await database.FetchPartitioning(null);
                }

                await PublishTablesAsync();

                // Trigger detection runs after the tables are published; its own publish scans
                // table columns for the Incrementing flag.
                if (database.DetectsIncrementsFromTriggers)
                {
                    database.DetectIncrementsFromTriggers();
                    await PublishIncrementsFromTriggersAsync();
                }
            }

            if (connection.IsRunning() && database.SupportsDistribution)
            {
                var policies = await database.FetchDistributionPolicies(null);
                await PublishDistributionPoliciesAsync(policies);
            }
        }

        // Archival engines return at once with nothing written. Unlike the source path, user data
        // types are fetched without checking SupportsUserDataTypes, and sequences are never read.
        // Indexes and foreign keys are published for both Target and TargetBasic because they sit
        // outside the includeColumns check.
        async Task LoadTargetMetadataAsync(bool includeColumns)
        {
            if (database.Engine.IsArchival())
            {
                return;
            }

            database.FetchSchemas();
            database.FetchUserDataTypes();
            database.FetchTables(request.GetIsDeferred());

            await PublishSchemasAsync();
            await PublishUserDataTypesAsync();
            await PublishTableNamesAsync();

            if (!includeColumns && database.CanReadAllMetadataAtOnce)
            {
                database.FetchAllTableColumnsAtOnce();
                await PublishTablesAsync();
            }

            if (database.SupportsIndexes)
            {
                database.FetchAllIndexes();
                await PublishIndexInfosAsync();
            }

            if (database.SupportsForeignKeys)
            {
                database.FetchAllForeignKeys();
                await PublishFkInfosAsync();
            }
        }

        // Each Publish helper starts from responseBuilder.Clone(), so every snapshot carries the
        // database tag and the completeness flag, and then sets its own section and payload.
        // responseBuilder itself is never sent to the client.
        Task PublishIndexInfosAsync()
        {
            var indexInfos = database.IndexInfos.Select(x => (IndexInfoModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.IndexInfos);
            snapshot.SetIndexes(indexInfos);
            return client.WriteSnapshotAsync(snapshot);
        }

        Task PublishFkInfosAsync()
        {
            var fkInfos = database.FkInfos.Select(x => (FkInfoModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.FkInfos);
            snapshot.SetForeignKeys(fkInfos);
            return client.WriteSnapshotAsync(snapshot);
        }

        async Task LoadSingleTableAsync(QualifiedName qualifiedName)
        {
            database.FetchSchemas();
            database.FetchUserDataTypes();
            await database.FetchSequences();

            // With foreign key support the whole table list is fetched; otherwise only the
            // requested name is registered with the database.
            if (database.SupportsForeignKeys)
            {
                database.FetchTables(request.GetIsDeferred());
            }
            else
            {
                database.GetOrAddTable(qualifiedName);
            }

            var table = database.FindTable(qualifiedName);
            // An unknown table ends the load with nothing written, yet the caller still reports
            // success.
            if (table == null)
            {
                return;
            }

            database.FetchSingleTableColumns(table, request.GetIsDeferred());
            if (database.SupportsIndexes)
            {
                database.FetchSingleTableIndexes(table);
            }

            if (database.SupportsForeignKeys)
            {
                database.FetchSingleTableConstraints(table);
            }

            if (connection.IsRunning() && database.SupportsPartitions)
            {
                await database.FetchPartitioning(table.Name);
            }

            // For MongoDb every known table is sent, one snapshot each. Only the requested table
            // had its columns, indexes and constraints fetched above.
            if (database.Engine.Type == EngineType.MongoDB)
            {
                foreach (var current in database.Tables)
                {
                    table = current;
                    await SendSingleTableAsync();
                }
            }
            else
            {
                await SendSingleTableAsync();
            }

            if (database.DetectsIncrementsFromTriggers)
            {
                database.DetectIncrementsFromTriggers();
                await PublishIncrementsFromTriggersAsync();
            }

            if (connection.IsRunning() && database.SupportsDistribution)
            {
                var policies = await database.FetchDistributionPolicies(qualifiedName);
                await PublishDistributionPoliciesAsync(policies);
            }

            // Reads the captured table variable when it is called, which lets the MongoDb loop
            // reassign it before each send.
            Task SendSingleTableAsync()
            {
                var snapshot = responseBuilder.Clone();
                snapshot.SetSection(MetadataSection.SingleTable);
                snapshot.SetTables([(TableModel)table]);
                return client.WriteSnapshotAsync(snapshot);
            }
        }

        // Not async: the writer's task is returned directly. An exception thrown here happens
        // while the switch is being evaluated inside the try, so it is still caught.
        Task LoadSingleTableTargetAsync(QualifiedName qualifiedName)
        {
            if (database.Engine.IsArchival())
            {
                return Task.CompletedTask;
            }

            database.FetchSchemas();
            database.FetchUserDataTypes();
            if (database.SupportsForeignKeys)
            {
                database.FetchTables(request.GetIsDeferred());
            }
            else
            {
                database.GetOrAddTable(qualifiedName);
            }

            // A flagged request looks the table up with FindTableExisting and a null second
            // argument; otherwise it uses FindTable.
            var table = request.GetIsFlagged() ? database.FindTableExisting(qualifiedName, null) : database.FindTable(qualifiedName);
            if (table == null)
            {
                return Task.CompletedTask;
            }

            database.FetchSingleTableColumns(table, request.GetIsDeferred());
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.SingleTableTarget);
            snapshot.SetTables([(TableModel)table]);
            return client.WriteSnapshotAsync(snapshot);
        }

        async Task LoadTableNamesAsync()
        {
            database.FetchSchemas();
            database.FetchTables(request.GetIsDeferred());
            await PublishSchemasAsync();
            await PublishTableNamesAsync();
        }

        async Task LoadUserDataTypesAsync()
        {
            database.FetchUserDataTypes();
            await PublishUserDataTypesAsync();
        }

        async Task LoadSequencesAsync()
        {
            await database.FetchSequences();
            await PublishSequencesAsync();
        }

        Task PublishSchemasAsync()
        {
            var schemas = database.Schemas.Select(x => (SchemaModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.Schemas);
            snapshot.SetSchemas(schemas);
            return client.WriteSnapshotAsync(snapshot);
        }

        Task PublishUserDataTypesAsync()
        {
            var userDataTypes = database.UserDataTypes.Select(x => (UserDataTypeModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.UserDataTypes);
            snapshot.SetUserDataTypes(userDataTypes);
            return client.WriteSnapshotAsync(snapshot);
        }

        Task PublishSequencesAsync()
        {
            var sequences = database.Sequences.Select(x => (SequenceModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.Sequences);
            snapshot.SetSequences(sequences);
            return client.WriteSnapshotAsync(snapshot);
        }

        // Sends the same table payload as PublishTablesAsync under the TableNames section. On the
        // source path it is sent before any columns are fetched.
        Task PublishTableNamesAsync()
        {
            var tables = database.Tables.Select(x => (TableModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.TableNames);
            snapshot.SetTables(tables);
            return client.WriteSnapshotAsync(snapshot);
        }

        Task PublishTablesAsync()
        {
            var tables = database.Tables.Select(x => (TableModel)x).ToArray();
            var snapshot = responseBuilder.Clone();
            snapshot.SetSection(MetadataSection.Tables);
            snapshot.SetTables(tables);
            return client.WriteSnapshotAsync(snapshot);
        }

        // A null policies array sends nothing. For example, three policies produce three
        // DistributionPolicies snapshots, each carrying one MetadataKey built from that policy's
        // name, label and tags.
        Task PublishDistributionPoliciesAsync((QualifiedName, string, string[])[] policies)
        {
            if (policies == null)
            {
                return Task.CompletedTask;
            }

            var tasks = new List<Task>();
            // All writes are started before any of them is awaited, and WhenAll completes only
            // after every write has finished.
            foreach (var (name, label, tags) in policies)
            {
                var key = new MetadataKey();
                key.SetQualifiedName(name);
                key.SetLabel(label);
                key.SetTags(tags);

                var snapshot = responseBuilder.Clone();
                snapshot.SetSection(MetadataSection.DistributionPolicies);
                snapshot.SetExtras(key);
                tasks.Add(client.WriteSnapshotAsync(snapshot));
            }

            return Task.WhenAll(tasks);
        }

        Task PublishIncrementsFromTriggersAsync()
        {
            var tasks = new List<Task>();
            // Only tables with at least one incrementing column are reported, and only their first
            // such column. A table whose columns id and seq are both incrementing yields one
            // snapshot naming id.
            foreach (var incrementingTable in database.Tables.Where(t => t.Columns.Any(c => c.Incrementing)))
            {
                var column = incrementingTable.Columns.First(c => c.Incrementing);
                var reference = new TableReference2(incrementingTable.Name, column.Name);

                var snapshot = responseBuilder.Clone();
                snapshot.SetSection(MetadataSection.IncrementsFromTriggers);
                snapshot.SetOptions(reference);
                tasks.Add(client.WriteSnapshotAsync(snapshot));
            }

            return Task.WhenAll(tasks);
        }
    }
}
