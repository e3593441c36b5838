/*
 * Plans and queues the target-side work of a replication run: index creation, table creation with
 * comment and mapping data, a refresh of target table names, per-table creation statuses, and the
 * choice of tables whose data is copied. Most work is wrapped in WorkItem2 objects and passed to
 * EnqueueSourceTarget. WaitForIdleAsync acts as a barrier wherever later steps need earlier queued
 * work to finish, or where the engine allows only one worker at a time. TableCreationContext
 * shares CreatedTables between ValidateTable and QueueCreateTable, so a table already queued at a
 * level is not queued again at that level below level 2.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using MetaAdapter.Base.Model;
using Meta;
using Meta.FileStorage;
using Meta.Loader;
using Meta.Model;
using ReplicationEngine;
using ReplicationEngine.WorkItems;
using ReplicationEngine.WorkItems.Metadata;
using Util;
using Util.Extensions;
using Helper = Util.Helper;

public sealed partial class ReplicationPlanner
{
    /// <summary>
    /// Gathers the indexes of created tables that copy data and filters them by what the target
    /// engine accepts. It builds SQL for each index, shortening the column list step by step, and
    /// either queues a CreateIndex work item or, on archival engines, creates the index directly.
    /// It always returns Success; indexes that cannot be built are logged or skipped rather than
    /// failing the run.
    /// </summary>
    private async Task<ResultTuple> CreateIndexesAsync()
    {
        ResultTuple result;
        // File-streaming primary databases on non-archival engines have no index pass at all.
        if (GetPrimaryDatabase().UsesFileStreaming && !Meta.EngineTypeExtensions.IsArchival(GetEngine()))
        {
            result = ResultTuple.Success;
        }
        else
        {
            List<(TableReplicationConfig Table, IndexDefinition3 Index)> list = new List<(TableReplicationConfig, IndexDefinition3)>();
            // Only tables already marked Created and with a non-zero DataCopying value contribute
            // indexes.
            foreach (TableReplicationConfig item in GetTables().Where((TableReplicationConfig t) => t.Status.TableStatus() == TableCreationStatus.Created).Where((TableReplicationConfig t) => t.DataCopying != 0))
            {
                Meta.EngineType engineType = GetEngine().Type;
                bool flag = engineType == Meta.EngineType.RedShift || engineType == Meta.EngineType.Snowflake;
                // Redshift, Snowflake and Vertica targets keep only NonUnique indexes. Every other
                // engine keeps all index types at this point.
                IEnumerable<(TableReplicationConfig Table, IndexDefinition3 Index)> val = (flag || Meta.EngineTypeExtensions.IsVerticaEngine(GetEngine().Type) ? (from i in item.GetIndexes()
                                                                                                                                                       where i.Type == Meta.Model.IndexType.NonUnique
                                                                                                                                                       select (Table: item, Index: i)) : item.GetIndexes().Select((IndexDefinition3 i) => (Table: item, Index: i)));
                if (GetEngineKind() == Meta.EngineType.DM)
                {
                    val = from i in val
                          where i.Index.SubType != Meta.Model.IndexSubType.Spatial
                          select i;
                }
                else if (GetEngineKind() == Meta.EngineType.Oracle)
                {
                    val = from i in val
                          where i.Index.SubType != Meta.Model.IndexSubType.Clustered
                          select i;
                }
                // The engine-specific filters above apply only to the indexes of the current table
                // before they are added to the shared list.
                list.AddRange(val);
            }
            // The count reported here covers every collected index, including ones later skipped
            // for missing columns or produced no SQL.
            Notifier.SetCounter(list.Count);
            bool flag2;
            Meta.EngineType targetType = GetEngine().Type;
            // flag2 means "wait once before the first non-primary index". On SQL Server and Azure
            // SQL it is always set. Elsewhere it is set only if some collected index has the
            // Primary subtype.
            if (targetType != Meta.EngineType.SQLServer && targetType != Meta.EngineType.SqlAzure)
            {
                flag2 = list.Any((a) => a.Index.Type == Meta.Model.IndexType.Primary);
            }
            else
            {
                flag2 = true;
            }

            // When set, every queued index is followed by a wait, so indexes are created one at a
            // time.
            bool singleWorkerIndexes = Meta.EngineTypeExtensions.IsSingleWorkerMetaIndexEngine(GetEngine());
            // Sorts by index type descending, then subtype, then target name, which fixes the
            // order in which indexes are queued.
            IOrderedEnumerable<(TableReplicationConfig, IndexDefinition3)> source = from i in list
                                                                                   orderby i.Index.Type descending, i.Index.SubType, i.Index.TargetName
                                                                                   select i;
            using IEnumerator<(TableReplicationConfig, IndexDefinition3)> e = source.GetEnumerator();
            while (e.MoveNext())
            {
                var (table, index) = e.Current;
                var database = GetTableDatabase(table);
                // The casing mode from Options is applied to the index name, using the case
                // sensitivity that the table's database reports for the source index name.
                string indexName = GetPrimaryDatabase().ApplyCasing(index.TargetName, database.IsCaseSensitiveIdentifier(index.Name), Options.GetNameCasing());
                // Each customized target column gets cased, and its Name is replaced by the target
                // name of the matching selected column, looked up by source name. That Name
                // becomes null when no selected column matches.
                index.CustomizedTargetColumns = index.CustomizedTargetColumns.Select((i) => i with { TargetName = GetPrimaryDatabase().ApplyCasing(i.TargetName, i.Case, Options.GetNameCasing()), Name = table.GetSelectedColumns().FirstOrDefault(c => c.Name == i.Name)?.TargetName }).ToArray();
                // If any index column cannot be resolved against the table, the index is only
                // written to the debug log and skipped.
                if (index.CustomizedColumns.Select(new ColumnLookup { Owner = this, Table = table }.FindColumn).Any((CustomizedColumn c) => c == null))
                {
                    Helper.DebugLog(StringResources.GetString(-1029293310), $"{StringResources.GetString(-1029293258)}{index.Name}{StringResources.GetString(-1029292306)}{table.Name}{StringResources.GetString(-1029293217)}{index.CustomizedColumns?.CommaSeparatedArray()}{StringResources.GetString(-1029293194)}", null);
                }
                else
                {
                    List<string> list2 = new List<string>();
                    string indexSql = null;
                    // Tries the full column list first, then drops the last column on each pass
                    // until the empty list has been tried. For example, 3 columns yields attempts
                    // with 3, 2, 1 and 0 columns. The loop exits only through the break below.
                    for (Meta.Model.IndexColumn[] array = index.ToIndexColumns(); array.Length >= 0; array = array[..^1])
                    {
                        indexSql = GetPrimaryDatabase().IndexSql(table.TargetName, indexName, array, index.Type, index.SubType);
                        if (indexSql.HasContent())
                        {
                            list2.Add(indexSql);
                            indexSql = GetPrimaryDatabase().AnsiCompatibleIndexSql(table.TargetName, indexName, array, index.Type);
                            // The ANSI-compatible variant is added only when it is non-empty and
                            // differs from the first statement collected.
                            if (indexSql.HasContent() && indexSql != list2[0])
                            {
                                list2.Add(indexSql);
                            }
                        }

                        if (array.Length == 0)
                        {
                            break;
                        }
                    }

                    // On DM, non-primary indexes are only reported as progress with the SQL last
                    // produced by the loop, and nothing is queued for them.
                    if (GetEngineKind() == Meta.EngineType.DM && !index.Type.IsPrimary())
                    {
                        Notifier.HandleRequestAsync(new ProgressInfo
                        {
                            ObjectName = table.Name,
                            Sql = indexSql
                        });
                        continue;
                    }

                    // An index is created only if at least one collected statement is non-blank.
                    if (list2.Count != 0 && !list2.All((string q) => q.IsNullOrWhiteSpace()))
                    {
                        IndexDefinition2 item = new IndexDefinition2();
                        item.SetObjectName(table.Name);
                        item.SetTargetObjectName(table.TargetName);
                        item.SetIndexName(index.TargetName);
                        item.SetElementSql(list2.ToArray());
                        item.SetIndexColumns(index.CustomizedTargetColumns.Select((i) => i.TargetName).ToArray());
                        item.Type = index.Type;
                        // Archival engines get an IndexModel built from the same name, table and
                        // columns, and it is created immediately and awaited instead of being
                        // queued.
                        if (Meta.EngineTypeExtensions.IsArchival(GetEngine()))
                        {
                            IEnumerable<IndexColumnModel> indexColumns = item.GetIndexColumns().Select((string a) => new IndexColumnModel
                            {
                                Name = a
                            });
                            IndexModel index2 = new IndexModel{Name = item.GetIndexName(), TableName = (QualifiedNameModel)item.GetTargetObjectName(), Type = item.Type, Columns = ImmutableCollectionsMarshal.AsImmutableArray(indexColumns.ToArray())};
                            await GetPrimaryDatabase().IndexCreate((Meta.Model.Index)index2);
                        }
                        else
                        {
                            WorkItem2 workItem = new WorkItem2
                            {
                                Type = WorkItemType.CreateIndex,
                                Context = GetStorage()
                            };
                            // The work item is keyed by the table's retry count value, the same id
                            // used for its messages and errors.
                            workItem.SetTargetId(table.GetRetryCount());
                            workItem.SetIndex(item);
                            WorkItem2 workItem2 = workItem;
                            // Clears flag2 and drains the queue, so everything queued so far
                            // finishes before the first non-primary index is enqueued. This
                            // happens at most once per call.
                            if (flag2 && !index.Type.IsPrimary())
                            {
                                flag2 = false;
                                await WaitForIdleAsync();
                            }

                            EnqueueSourceTarget(workItem2);
                            if (singleWorkerIndexes)
                            {
                                await WaitForIdleAsync();
                            }
                        }
                    }
                }
            }
            // Final barrier: all queued index work finishes before Success is returned.
            await WaitForIdleAsync();
            result = ResultTuple.Success;
        }
        return result;
    }

    /// <summary>
    /// Holds the per-run state for table creation. CreatedTables records each (table, level) pair
    /// already queued, and CanCreateTables decides whether tables may be created.
    /// </summary>
    private sealed class TableCreationContext
    {
        public ReplicationPlanner Owner;

        public List<(TableReplicationConfig Table, int Distance)> CreatedTables;

        public bool CanCreateTables;

        /// <summary>
        /// Validates the table, then queues its creation. Engines restricted to a single metadata
        /// worker wait for each table to finish before the next one is processed.
        /// </summary>
        internal async Task ProcessTableAsync(TableReplicationConfig table, int level)
        {
            if (!ValidateTable(table, level))
            {
                return;
            }

            QueueCreateTable(table, level);
            if (Meta.EngineTypeExtensions.IsSingleWorkerMetaEngine(Owner.GetEngine()))
            {
                await Owner.WaitForIdleAsync();
            }
        }

        /// <summary>
        /// Returns false, reporting why, when the table must not be queued. When the same table was
        /// already queued at the same level and that level is 0 or 1, the table is marked Created
        /// instead of being created again. When the table has no columns or no selected columns,
        /// creation is refused.
        /// </summary>
        internal bool ValidateTable(TableReplicationConfig table, int level)
        {
            (TableReplicationConfig Table, int Distance) val = CreatedTables.FirstOrDefault((x) => x.Table == table && x.Distance == level);
            string a2;
            IReadOnlyList<CustomizedColumn> collection;

            if (val.Table != null && level < 2)
            {
                table.Status.SetTableStatus(TableCreationStatus.Created);
                Owner.ReportMessage(table.GetRetryCount(), $"{StringResources.GetString(-1029293051)}{table.TargetName}{StringResources.GetString(-1029293007)}{val.Table.Name}{StringResources.GetString(-1029243285)}");
                return false;
            }

            a2 = string.Empty;
            collection = table.GetColumns();
            if (collection.Count == 0)
            {
                a2 = StringResources.GetString(-1029292985);
            }
            else if (table.GetSelectedColumns().Length == 0)
            {
                a2 = StringResources.GetString(-1029292946);
            }
            else
            {
                // A column with no source column or no data type counts as unknown, the same as an
                // explicitly unknown type. When SkipComputedColumns is on, computed columns are
                // left out of this list.
                string[] array = (from CustomizedColumn x in table.GetSelectedColumns()
                                  where x.SourceColumn?.DataType?.IsUnknown ?? true
                                  where Owner.Options.GetCopyComputedColumns() || !(x.SourceColumn?.IsComputed ?? false)
                                  select x.Name).ToArray();
                if (array.Length != 0)
                {
                    a2 = StringResources.GetString(-1029292912) + string.Join(StringResources.GetString(-1029272992), array) + StringResources.GetString(-1029243040);
                }

                // Detects duplicate target column names across all columns, not only the selected
                // ones, comparing them ordinally and ignoring null names.
                if (collection.Select((CustomizedColumn c) => new ValueHolder<string>(c.TargetName)).Where((ValueHolder<string> v) => v.GetValue() != null).GroupBy((v) => v.GetValue(), (v) => v.GetValue(), StringComparer.Ordinal).Any((g) => g.Count() > 1))
                {
                    a2 = StringResources.GetString(-1029292887);
                }

                string[] array2 = (from CustomizedColumn x in table.GetSelectedColumns()
                                   where x.IsUserDefinedColumn() && x.TargetNotNull && x.TargetDefault.IsNullOrWhiteSpace()
                                   select x.TargetName).ToArray();
                // The checks run in sequence and each failure overwrites a2, so only the last
                // failing check's message is reported.
                if (array2.Length != 0)
                {
                    a2 = StringResources.GetString(-1029292803) + string.Join(StringResources.GetString(-1029272992), array2) + StringResources.GetString(-1029243040);
                }
            }

            if (a2.HasContent())
            {
                Owner.ReportError(table.GetRetryCount(), $"{StringResources.GetString(-1029292278)}{table.Name}{StringResources.GetString(-1029272176)}{a2}{StringResources.GetString(-1029243285)}", null);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Applies the same predicate as the unknown-type filter in ValidateTable. For example,
        /// with SkipComputedColumns on, a computed column with a missing type returns false, while
        /// a non-computed one returns true.
        /// </summary>
        internal bool IsColumnIncluded(CustomizedColumn a)
        {
            if (a.SourceColumn?.DataType?.IsUnknown ?? true)
            {
                if (!Owner.Options.GetCopyComputedColumns())
                {
                    return !(a.SourceColumn?.IsComputed ?? false);
                }
                return true;
            }
            return false;
        }

        internal void QueueCreateTable(TableReplicationConfig table, int level)
        {
            QualifiedName name;
            // Level 0 uses the target name unchanged. Level 1 and above append a resource string
            // plus the level number, so each level gets its own target name.
            if (level >= 1)
            {
                QualifiedName targetName = table.TargetName;
                name = targetName.NameAppend($"{StringResources.GetString(-1029292241)}{level}");
            }
            else
            {
                name = table.TargetName;
            }

            WorkItem2 obj = new WorkItem2
            {
                Type = WorkItemType.CreateTable,
                Context = Owner.GetStorage()
            };
            obj.SetTargetId(table.GetRetryCount());
            obj.SetTable(BuildCreateTableRequest());
            WorkItem2 workItem = obj;
            Owner.EnqueueSourceTarget(workItem);
            // Recording the pair here is what lets ValidateTable recognize a repeat request for
            // the same table and level.
            CreatedTables.Add((table, level));
            if (Owner.Options.IsScriptOnly())
            {
                // In script-only mode, the unsuffixed target name is passed to GetOrAddTable on
                // the primary database.
                Owner.GetPrimaryDatabase().GetOrAddTable(table.TargetName);
            }

            // A local function that captures name, so the definition, mapping rule and comment SQL
            // all use the level-suffixed name.
            TableDefinition BuildCreateTableRequest()
            {
                // File-streaming targets get an InitializeFile definition that carries the
                // converted selected columns. The mapping label is the raw table comment, and no
                // comment SQL is built.
                if (Owner.GetPrimaryDatabase().UsesFileStreaming)
                {
                    TableDefinition fileDefinition = new TableDefinition { Type = CreateTableType.InitializeFile };
                    fileDefinition.SetFullName(table.Name);
                    fileDefinition.SetTargetFullName(name);
                    fileDefinition.SetColumns(table.GetSelectedColumns().Select(static c => c.TargetColumn).Select((c) => new LoaderColumnInfo(c)).ToArray());
                    MappingRule fileRule = new MappingRule { SourceName = table.Name, TargetName = name, Label = table.GetTableComment() };
                    fileDefinition.SetMappingRule(fileRule);
                    return fileDefinition;
                }
                List<TableMapping2> list = new List<TableMapping2>();
                // Only selected columns that carry a comment get a mapping entry. The description
                // of each entry is the engine-specific column comment SQL.
                foreach (CustomizedColumn item in from l in table.GetSelectedColumns()
                                                  where l.GetComment().HasContent()
                                                  select l)
                {
                    TableMapping2 val = new TableMapping2 { TargetName = item.TargetName };
                    val.SetName(item.Name);
                    val.SetDescription(Owner.GetPrimaryDatabase().ColumnCommentSql(name, item.TargetName, item.GetComment()));
                    TableMapping2 val2 = val;
                    list.Add(val2);
                }

                // The table comment SQL is built only when a comment exists; otherwise the rule
                // label is null.
                string text = (table.GetTableComment().HasContent() ? Owner.GetPrimaryDatabase().TableCommentSql(name, table.GetTableComment()) : null);
                TableDefinition definition = new TableDefinition { Type = CreateTableType.Sql };
                definition.SetFullName(table.Name);
                definition.SetTargetFullName(name);
                definition.SetSql(table.BuildCreateTableSql(Owner.GetPrimaryDatabase(), name));
                definition.SetResolvedSourceName(table.GetResolvedSourceName());
                definition.SetResolvedTargetName(table.GetResolvedTargetName());
                definition.SetDistributionDdl(table.DistributionDdl);
                definition.ColumnMappings = table.GetConstraints();
                MappingRule rule = new MappingRule { SourceName = table.Name, TargetName = name, Label = text, Columns = list.ToArray() };
                definition.SetMappingRule(rule);
                return definition;
            }
        }

        /// <summary>
        /// Reads the current table names of the target through a queued metadata request and waits
        /// for it to finish. Script-only runs, targets without table creation, and archival engines
        /// skip the read and complete at once.
        /// </summary>
        internal Task RequestTableNames()
        {
            if (Owner.Options.IsScriptOnly() || Owner.GetPrimaryDatabase().SupportsTableCreation == false || Meta.EngineTypeExtensions.IsArchival(Owner.GetEngine()))
            {
                return Task.CompletedTask;
            }
            WorkItem2 workItem = new WorkItem2 {Type = WorkItemType.ReadMetadata };
            MetadataRequest metadata = new MetadataRequest
            {
                IsTarget = true
            };
            metadata.SetSection(MetadataSection.TableNames);
            workItem.SetMetadata(metadata);
            Owner.EnqueueSourceTarget(workItem);
            return Owner.WaitForIdleAsync();
        }

        /// <summary>
        /// Recomputes the creation status of every table not already marked CreationFailed. The
        /// lookup uses the target's table list through FindTable. A cancellation stops the loop,
        /// and the remaining tables keep their previous status.
        /// </summary>
        internal void UpdateTableStatuses()
        {
            // A table this run created keeps its Created status (CreateIndexesAsync takes those only).
            foreach (TableReplicationConfig item in Owner.GetTables().Where((TableReplicationConfig t) => t.Status.TableStatus() is not (TableCreationStatus.FailedCreating or TableCreationStatus.Created)))
            {
                if (Owner.GetCancellationToken().IsCancellationRequested)
                {
                    break;
                }
                Meta.Model.Table table = Owner.GetPrimaryDatabase().FindTable(item.TargetName);
                CreationState status = item.Status;
                bool flag = item.IsMappingAllowed(Owner.Catalog.Type, Owner.Options);
                if (flag)
                {
                    // A mapped table is only marked Existing when nothing may or need be created.
                    // That covers script-only runs, a table that already exists, a target without
                    // table creation, archival engines, and an engine that cannot create tables
                    // (CanCreateTables). Otherwise it is marked Create.
                    status.SetTableStatus((Owner.Options.IsScriptOnly() || table is not null || !Owner.GetPrimaryDatabase().SupportsTableCreation || Meta.EngineTypeExtensions.IsArchival(Owner.GetEngine()) || !CanCreateTables) ? TableCreationStatus.UsedExisting : TableCreationStatus.Create);
                }
                else
                {
                    // An unmapped table becomes CreateUnmapped only when creation is possible,
                    // CanCreateTables is set, and the table does not yet exist. Otherwise it
                    // becomes NotMapped.
                    status.SetTableStatus((Owner.Options.IsScriptOnly() || !Owner.GetPrimaryDatabase().SupportsTableCreation || Meta.EngineTypeExtensions.IsArchival(Owner.GetEngine()) || !CanCreateTables || table is not null) ? TableCreationStatus.NotMapped : TableCreationStatus.CreateUnmapped);
                }

                if (!status.OriginalOrReservedDesign())
                {
                    string text;
                    if (!flag)
                    {
                        text = $"{StringResources.GetString(-1029292196)}{item.TargetName}{StringResources.GetString(-1029292206)}";
                    }
                    else if (item.TargetName?.IsEmpty() == false)
                    {
                        text = $"{StringResources.GetString(-1029292097)}{item.TargetName}{StringResources.GetString(-1029266750)}";
                    }
                    else
                    {
                        text = $"{StringResources.GetString(-1029292171)}{item.Name}{StringResources.GetString(-1029266750)}";
                    }

                    string a = text;
                    Owner.ReportError(item.GetRetryCount(), a, null);
                }
            }
        }
    }

    private sealed partial class DataMigrator
    {
        public ReplicationPlanner Engine;

        public bool ForceCopy;

        public int BatchSize;

        public TableReplicationConfig[] Tables;

        /// <summary>
        /// Copies data only when DataCopying is non-zero, and then either when the storage
        /// temperature is Cold or when the table status is valid. For example, a table in a failed
        /// state on Cold storage is still copied.
        /// </summary>
        internal bool ShouldCopyData(TableReplicationConfig table)
        {
            return table.DataCopying != 0 && (Engine.GetTemperature() == StorageTemperature.Cold || table.Status.OriginalOrReservedDesign());
        }
    }
}
