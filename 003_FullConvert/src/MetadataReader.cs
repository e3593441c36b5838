/*
 * The ReadMetadata work item of a worker (DataContext). It reads one requested
 * section of a database's metadata on the worker's own connection (the target, or the source
 * named by the request's alias) and sends each part it read to the run as a ChangeNotice through
 * the gateway; ReplicationRunner.ApplyMetadata puts each notice into the project's database
 * model. Every fetch comes before the notice that reads its result. Written after the engine's
 * metadata loader in 004 (MetadataLoader2), which sends the same sections to its own writer.
 */
#nullable disable

using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;
using Meta.Model;

using MetaAdapter.Base.Model;

using ReplicationEngine.WorkItems.Metadata;

using Util;

public static class MetadataReader
{
    /// <summary>
    /// Success once the section is read and sent, also when there was nothing to send (an
    /// archival target, a table not found); a failure carrying the exception when a step throws.
    /// </summary>
    public static async Task<ResultTuple> ReadMetadataAsync(DataContext context, MetadataRequest request, StoreGateway gateway)
    {
        IDatabase database = request.IsTarget ? context.TargetDatabase : context.GetSourceDatabase(request.DatabaseName);
        try
        {
            await (request.SetsSection switch
            {
                MetadataSection.Source => ReadSourceAsync(false),
                MetadataSection.SourceBasic => ReadSourceAsync(true),
                MetadataSection.Target => ReadTargetAsync(false),
                MetadataSection.TargetBasic => ReadTargetAsync(true),
                MetadataSection.SingleTable => ReadSingleTableAsync(request.TableName?.WithoutDatabaseAlias()),
                MetadataSection.SingleTableTarget => ReadSingleTableTargetAsync(request.TableName?.WithoutDatabaseAlias()),
                MetadataSection.Schemas => ReadSchemasAsync(),
                MetadataSection.TableNames => ReadTableNamesAsync(),
                MetadataSection.UserDataTypes => ReadUserDataTypesAsync(),
                MetadataSection.Sequences => ReadSequencesAsync()
            });
        }
        catch (Exception e)
        {
            return ResultTuple.Failure(e, nameof(MetadataReader));
        }

        return ResultTuple.Success;

        async Task ReadSchemasAsync()
        {
            database.FetchSchemas();
            await SendSchemasAsync();
        }

        // The basic read stops after the names; the full one also reads columns, indexes, keys,
        // partitions, trigger-filled columns and distribution policies.
        async Task ReadSourceAsync(bool basic)
        {
            database.FetchSchemas();
            if (database.SupportsUserDataTypes)
            {
                database.FetchUserDataTypes();
            }

            await database.FetchSequences();
            database.FetchTables(request.IncludeViews);

            await SendSchemasAsync();
            await SendUserDataTypesAsync();
            await SendSequencesAsync();
            await SendTableNamesAsync();

            if (basic)
            {
                return;
            }

            // Engines that cannot read all tables at once get one SingleTable read per table.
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

                if (IsRunning() && database.SupportsPartitions)
                {
                    await database.FetchPartitioning(null);
                }

                await SendTablesAsync();

                if (database.DetectsIncrementsFromTriggers)
                {
                    database.DetectIncrementsFromTriggers();
                    await SendIncrementsFromTriggersAsync();
                }
            }

            if (IsRunning() && database.SupportsDistribution)
            {
                await SendDistributionPoliciesAsync(await database.FetchDistributionPolicies(null));
            }
        }

        // Archival targets have nothing to read. Indexes and foreign keys are read for the basic
        // read too, since the planner checks the target's keys before it drops or loads tables.
        async Task ReadTargetAsync(bool basic)
        {
            if (database.Engine.IsArchival())
            {
                return;
            }

            database.FetchSchemas();
            database.FetchUserDataTypes();
            database.FetchTables(false);

            await SendSchemasAsync();
            await SendUserDataTypesAsync();
            await SendTableNamesAsync();

            if (!basic && database.CanReadAllMetadataAtOnce)
            {
                database.FetchAllTableColumnsAtOnce();
                await SendTablesAsync();
            }

            if (database.SupportsIndexes)
            {
                database.FetchAllIndexes();
                await SendAsync(MetadataSection.IndexInfos, n => n.SetIndexInfos(database.IndexInfos.Select(x => (IndexInfoModel)x).ToArray()));
            }

            if (database.SupportsForeignKeys)
            {
                database.FetchAllForeignKeys();
                await SendAsync(MetadataSection.FkInfos, n => n.SetFkInfos(database.FkInfos.Select(x => (FkInfoModel)x).ToArray()));
            }
        }

        async Task ReadSingleTableAsync(QualifiedName name)
        {
            database.FetchSchemas();
            database.FetchUserDataTypes();
            await database.FetchSequences();

            // With foreign keys the whole table list is read (the keys name other tables);
            // otherwise only the requested table is registered.
            if (database.SupportsForeignKeys)
            {
                database.FetchTables(request.IncludeViews);
            }
            else
            {
                database.GetOrAddTable(name);
            }

            Table table = database.FindTable(name);
            if (table == null)
            {
                return;
            }

            database.FetchSingleTableColumns(table, request.IncludeViews);
            if (database.SupportsIndexes)
            {
                database.FetchSingleTableIndexes(table);
            }

            if (database.SupportsForeignKeys)
            {
                database.FetchSingleTableConstraints(table);
            }

            if (IsRunning() && database.SupportsPartitions)
            {
                await database.FetchPartitioning(table.Name);
            }

            await SendAsync(MetadataSection.SingleTable, n => n.SetTables([(TableModel)table]));

            if (database.DetectsIncrementsFromTriggers)
            {
                database.DetectIncrementsFromTriggers();
                await SendIncrementsFromTriggersAsync();
            }

            if (IsRunning() && database.SupportsDistribution)
            {
                await SendDistributionPoliciesAsync(await database.FetchDistributionPolicies(name));
            }
        }

        Task ReadSingleTableTargetAsync(QualifiedName name)
        {
            if (database.Engine.IsArchival())
            {
                return Task.CompletedTask;
            }

            database.FetchSchemas();
            database.FetchUserDataTypes();
            if (database.SupportsForeignKeys)
            {
                database.FetchTables(false);
            }
            else
            {
                database.GetOrAddTable(name);
            }

            Table table = database.FindTableExisting(name);
            if (table == null)
            {
                return Task.CompletedTask;
            }

            database.FetchSingleTableColumns(table, false);
            return SendAsync(MetadataSection.SingleTableTarget, n => n.SetTables([(TableModel)table]));
        }

        async Task ReadTableNamesAsync()
        {
            database.FetchSchemas();
            database.FetchTables(request.IncludeViews);
            await SendSchemasAsync();
            await SendTableNamesAsync();
        }

        async Task ReadUserDataTypesAsync()
        {
            database.FetchUserDataTypes();
            await SendUserDataTypesAsync();
        }

        async Task ReadSequencesAsync()
        {
            await database.FetchSequences();
            await SendSequencesAsync();
        }

        Task SendSchemasAsync() =>
            SendAsync(MetadataSection.Schemas, n => n.SetSchemas(database.Schemas.Select(x => (SchemaModel)x).ToArray()));

        Task SendUserDataTypesAsync() =>
            SendAsync(MetadataSection.UserDataTypes, n => n.SetUserDataTypes(database.UserDataTypes.Select(x => (UserDataTypeModel)x).ToArray()));

        Task SendSequencesAsync() =>
            SendAsync(MetadataSection.Sequences, n => n.SetSequences(database.Sequences.Select(x => (SequenceModel)x).ToArray()));

        Task SendTableNamesAsync() =>
            SendAsync(MetadataSection.TableNames, n => n.SetTables(database.Tables.Select(x => (TableModel)x).ToArray()));

        Task SendTablesAsync() =>
            SendAsync(MetadataSection.Tables, n => n.SetTables(database.Tables.Select(x => (TableModel)x).ToArray()));

        // One notice per table with an incrementing column, naming its first such column.
        async Task SendIncrementsFromTriggersAsync()
        {
            foreach (Table table in database.Tables.Where(t => t.Columns.Any(c => c.Incrementing)).ToArray())
            {
                string column = table.Columns.First(c => c.Incrementing).Name;
                await SendAsync(MetadataSection.IncrementsFromTriggers, n => n.SetIncrementInfo(new IncrementInfo(table.Name, column)));
            }
        }

        // One notice per policy; none when the engine returned no list.
        async Task SendDistributionPoliciesAsync((QualifiedName Table, string Type, string[] Columns)[] policies)
        {
            foreach (var (table, type, columns) in policies ?? [])
            {
                var policy = new IndexDefinition();
                policy.SetTableName(table);
                policy.SetConstraintName(type);
                policy.SetColumns(columns);
                await SendAsync(MetadataSection.DistributionPolicies, n => n.SetDistributionPolicy(policy));
            }
        }

        Task SendAsync(MetadataSection section, Action<ChangeNotice> fill)
        {
            var notice = new ChangeNotice { IsTarget = request.IsTarget };
            notice.SetDatabaseName(request.DatabaseName);
            notice.SetSection(section);
            fill(notice);
            return gateway.HandleChange(notice);
        }

        bool IsRunning() => !context.GetCancellationToken().IsCancellationRequested;
    }
}
