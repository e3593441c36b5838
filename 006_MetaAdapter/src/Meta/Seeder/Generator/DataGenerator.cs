/*
 * Builds synthetic row data for every selected source table. GenerateDataAsync loads schemas and
 * columns, then turns the per-table constraint metadata into frozen lookups of primary, unique,
 * foreign, self-referencing and check columns. It then walks the tables in dependency-ordered
 * groups, and within a group BuildTables handles tables in parallel: it sizes each table from its
 * key columns, allocates typed column buffers, fills key columns first and the rest afterwards,
 * and registers the result in _seederTables. Foreign-key columns are filled by copying key values
 * from parent tables already in _seederTables, so groups must finish in order. Check-constraint
 * bounds take priority over type-driven random values throughout.
 */
#nullable enable
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Frozen;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Meta.Model;
using Util;
using Util.Extensions;
using Meta.Extensions;
using Meta.Interfaces;
using Meta.Seeder.DataGenerator;


namespace Meta.Seeder.Generator
{
    /// <summary>
    /// One instance carries state through a GenerateDataAsync run: the frozen lookups are replaced
    /// once by BuildConstraintLookups and only read afterwards, while _seederTables, _tableGroups
    /// and _xmlCollections grow as tables are processed.
    /// </summary>
    public class DataGenerator
    {
        private IDatabase? _sourceDb;
        private IDatabase? _targetDb;
        private readonly GeneratorOptions _options;
        /// <summary>
        /// Constraint descriptors per table. Every lookup below is derived from it, and
        /// GetRelatedTables and BuildConstraints read it directly with the null-forgiving operator,
        /// so it has to be set before GenerateDataAsync runs.
        /// </summary>
        private IReadOnlyDictionary<QualifiedName, TableDescriptor[]>? _metadata;

        private readonly List<SeederTableGroup> _tableGroups;
        private readonly List<SeederXmlCollection> _xmlCollections;
        /// <summary>
        /// Concurrent because BuildTables workers add finished tables while FillForeignKeyColumns,
        /// on other workers, reads parent tables from it; TryAdd keeps the first table stored under
        /// a name.
        /// </summary>
        private readonly ConcurrentDictionary<QualifiedName, SeederTable> _seederTables;

        /// <summary>
        /// GetRelatedTables and BuildConstraints resolve referenced tables here; a referenced name
        /// not found in it drops that dependency edge and that foreign-key constraint.
        /// </summary>
        private Dictionary<QualifiedName, Model.Table> _sourceTables = [];
        /// <summary>
        /// Template context for ValueGenerator; every seeding pass copies it with a with-expression
        /// and sets table, column and type details on the copy, so the template itself is not
        /// changed by seeding.
        /// </summary>
        private RandValueContext? _randContext;

        /// <summary>
        /// Per-table key-column sets compared case-insensitively. They start empty and are swapped
        /// in whole by BuildConstraintLookups, so parallel readers see either the empty default or
        /// the complete frozen set, never a half-built one.
        /// </summary>
        private FrozenDictionary<QualifiedName, FrozenSet<string>> _primaryKeyColumns
            = FrozenDictionary<QualifiedName, FrozenSet<string>>.Empty;

        private FrozenDictionary<QualifiedName, FrozenSet<string>> _uniqueKeyColumns
            = FrozenDictionary<QualifiedName, FrozenSet<string>>.Empty;

        private FrozenDictionary<QualifiedName, FrozenSet<string>> _foreignKeyColumns
            = FrozenDictionary<QualifiedName, FrozenSet<string>>.Empty;

        /// <summary>
        /// Foreign-key columns whose constraint references the owning table; BuildColumns marks a
        /// column self-referencing only when it is also found in _foreignKeyColumns.
        /// </summary>
        private FrozenDictionary<QualifiedName, FrozenSet<string>> _selfReferenceColumns
            = FrozenDictionary<QualifiedName, FrozenSet<string>>.Empty;

        /// <summary>
        /// At most one check constraint per column; several CHECK clauses on the same column are
        /// folded into one by MergeConstraint.
        /// </summary>
        private FrozenDictionary<QualifiedName, FrozenDictionary<string, TableColumnConstraint>> _checkConstraints
            = FrozenDictionary<QualifiedName, FrozenDictionary<string, TableColumnConstraint>>.Empty;
        /// <summary>
        /// Target tables keyed by name, each paired with the name to write and its column map.
        /// BuildColumns consults it only when it has entries; while it is empty every target table
        /// and column name stays null and target types equal source types.
        /// </summary>
        private FrozenDictionary<
            QualifiedName,
            (QualifiedName TableName, FrozenDictionary<string, TableColumn> Columns)> _targetTables
            = FrozenDictionary<
                QualifiedName,
                (QualifiedName, FrozenDictionary<string, TableColumn>)
            >.Empty;

        /// <summary>
        /// Only stores its inputs; no schema or metadata is read until GenerateDataAsync.
        /// </summary>
        public DataGenerator(
            IDatabase sourceDb,
            IDatabase targetDb,
            GeneratorOptions options,
            IReadOnlyDictionary<QualifiedName, TableDescriptor[]> metadata)
        {
            _sourceDb = sourceDb;
            _targetDb = targetDb;
            _options = options;
            _metadata = metadata;
            _tableGroups = [];
            _xmlCollections = [];
            _seederTables = [];
        }

        /// <summary>
        /// Key column types whose row count GetRecordCount caps by the number of distinct values
        /// the type and its precision can hold, instead of using the string collision formula.
        /// </summary>
        private static readonly FrozenSet<ColumnType> NumericKeyTypes =
        [
            ColumnType.I1, ColumnType.I2, ColumnType.I3, ColumnType.I4, ColumnType.I8,
            ColumnType.UI1, ColumnType.UI2, ColumnType.UI3, ColumnType.UI4, ColumnType.UI8,
            ColumnType.DECIMAL, ColumnType.DOUBLE, ColumnType.FLOAT
        ];

        /// <summary>
        /// selectedTables limits the run to tables whose schema and name match, ignoring case; null
        /// seeds every table. The steps depend on each other: the lookups need the metadata,
        /// grouping needs the loaded tables, and each group needs earlier groups registered so
        /// their key values can be copied.
        /// </summary>
        public async Task<GeneratorResponse> GenerateDataAsync(QualifiedName[]? selectedTables = null)
        {
            var db = _sourceDb!;

            // 1. Load schemas, tables and columns.
            await LoadSchemaAsync(db, _metadata != null);

            // 2. Build the constraint lookups used while seeding.
            BuildConstraintLookups();

            // Groups come back in the order GroupByDependencies produces, with GetRelatedTables
            // supplying each table's parents.
            var tableTasks = GroupTables(selectedTables);

            // 3. Process all table groups
            for (var i = 0; i < tableTasks.Count; i++)
            {
                var tables = BuildTables(tableTasks[i]);
                foreach (var table in tables)
                {
                    // BuildTables already added each table as it finished, and TryAdd keeps that
                    // first entry, so this adds nothing for names already present.
                    _seederTables.TryAdd(table.Name, table);
                }
                // The group keeps its tables in the order the bag enumerates them, not the order
                // they were listed in the group.
                _tableGroups.Add(new SeederTableGroup([.. tables]));
            }

            // Success is reported whenever no exception escapes; a table whose foreign-key parent
            // was not found is still returned, with that column left short.
            return GeneratorResponse.Build(_tableGroups);
        }

        /// <summary>
        /// Builds constraint lookup tables (PK/UK/FK/check) from the constraint metadata.
        /// </summary>
        private void BuildConstraintLookups()
        {
            // Get metadata to process constraints
            var metadata = _metadata;

            // Mutable builders filled per table; they are frozen at the end so the parallel
            // seeding only ever reads immutable collections.
            Dictionary<QualifiedName, HashSet<string>> pkCols = [],
                                                       ukCols = [],
                                                       fkCols = [],
                                                       selfRefFKColumns = [];
            Dictionary<QualifiedName, Dictionary<string, TableColumnConstraint>>
                checkConstraints = [];

            // Process all the constraints from the metadata
            foreach (var sourceTable in metadata!)
            {
                var (tableName, constraints) = sourceTable;

                foreach (var constraint in constraints)
                {
                    // Process based on constraint type
                    switch (constraint.Type)
                    {
                        // Constraint kinds with no key, reference or range information contribute
                        // nothing to the lookups and are skipped.
                        case ConstraintType.Unknown:
                            continue;

                        case ConstraintType.Default:
                            continue;

                        case ConstraintType.Nullability:
                            continue;

                        case ConstraintType.OracleScope:
                            continue;

                        case ConstraintType.OracleWithRowid:
                            continue;

                        // Every column of a composite key lands in the same per-table set, so
                        // membership says only that a column belongs to some primary key, not to
                        // which one.
                        case ConstraintType.PrimaryKey:
                            // Process primary keys - store column names
                            AddKeyColumns(
                                pkCols,
                                tableName,
                                constraint.PrimaryKeyColumns
                                    .Select(x => x.Name));
                            break;

                        case ConstraintType.UniqueKey:
                            // Process unique keys - store column names
                            AddKeyColumns(
                                ukCols,
                                tableName,
                                constraint.UniqueColumns
                                    .Select(x => x.Name));
                            break;

                        case ConstraintType.ForeignKey:
                            // Process foreign keys - store column names
                            AddKeyColumns(
                                fkCols,
                                tableName,
                                constraint.ForeignKeyColumns
                                    .Select(x => x.AsString));

                            // A foreign key that points back at its own table also enters the
                            // self-reference set, which lets SeedKeyColumns seed a key column of
                            // that kind itself instead of waiting for a copy from a parent.
                            if (constraint.ReferencedTable == tableName)
                            {
                                AddKeyColumns(
                                    selfRefFKColumns,
                                    tableName,
                                    constraint.ForeignKeyColumns
                                        .Select(x => x.Name));
                            }
                            break;

                        case ConstraintType.Check:
                            // Process check constraints - store the constraint definition
                            var checkConstraint = constraint.CheckConstraint;
                            // A check clause for which HasConstraint is false is dropped, so every
                            // stored entry carries at least one usable rule.
                            if (checkConstraint != null && checkConstraint.HasConstraint)
                            {
                                if (!checkConstraints.TryGetValue(
                                    tableName, out var tableConstraints))
                                {
                                    checkConstraints[tableName] = tableConstraints
                                        = new Dictionary<
                                            string,
                                            TableColumnConstraint>(
                                            StringComparer.OrdinalIgnoreCase);
                                }

                                // Entries are keyed by bare column name; a second clause on a
                                // column already present is merged into the stored object, which
                                // is changed in place rather than replaced.
                                var columnName = checkConstraint.ColumnName.Name;
                                if (tableConstraints
                                        .TryGetValue(columnName, out
                                        var existingConstraint))
                                {
                                    MergeConstraint(
                                        existingConstraint,
                                        checkConstraint);
                                }
                                else
                                {
                                    tableConstraints[columnName] = checkConstraint;
                                }
                            }
                            break;
                    }
                }
            }

            // Store the finalized constraint data in the generator
            _primaryKeyColumns = pkCols
                .ToFrozenDictionary(
                    x => x.Key,
                    x => x.Value.ToFrozenSet(StringComparer.OrdinalIgnoreCase));
            _uniqueKeyColumns = ukCols
                .ToFrozenDictionary(
                    k => k.Key,
                    k => k.Value.ToFrozenSet(StringComparer.OrdinalIgnoreCase));
            _foreignKeyColumns = fkCols
                .ToFrozenDictionary(
                    c => c.Key,
                    c => c.Value.ToFrozenSet(StringComparer.OrdinalIgnoreCase));
            _selfReferenceColumns = selfRefFKColumns
                .ToFrozenDictionary(
                    c => c.Key,
                    c => c.Value.ToFrozenSet(StringComparer.OrdinalIgnoreCase));
            _checkConstraints = checkConstraints
                .ToFrozenDictionary(
                    c => c.Key,
                    c => c.Value.ToFrozenDictionary(
                        StringComparer.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Folds clause c into i in place. Allowed-value lists from c replace those of i when
        /// non-empty; numeric and date bounds keep whichever side is tighter together with that
        /// side's inclusivity. Example: i has Min 0 inclusive and Max 100, c has Min 5 exclusive
        /// and Max 200, giving Min 5 exclusive and Max 100.
        /// </summary>
        private static void MergeConstraint(
            TableColumnConstraint i,
            TableColumnConstraint c)
        {
            // Merge allowed values
            if (c.AllowedNumeric is { Length: > 0 })
            {
                i.AllowedNumeric = c.AllowedNumeric;
            }

            if (c.AllowedStrings is { Length: > 0 })
            {
                i.AllowedStrings = c.AllowedStrings;
            }

            if (c.AllowedDates is { Length: > 0 })
            {
                i.AllowedDates = c.AllowedDates;
            }

            // Merge numeric bounds — take the tighter bound
            if (c.MinNumeric is not null)
            {
                // Bounds are compared by raw value, so when both minimums are equal the
                // inclusivity already in i stays: Min 5 inclusive merged with Min 5 exclusive
                // remains inclusive.
                if (i.MinNumeric is null || c.MinNumeric > i.MinNumeric)
                {
                    i.MinNumeric = c.MinNumeric;
                    i.MinInclusive = c.MinInclusive;
                }
            }
            if (c.MaxNumeric is not null)
            {
                if (i.MaxNumeric is null || c.MaxNumeric < i.MaxNumeric)
                {
                    i.MaxNumeric = c.MaxNumeric;
                    i.MaxInclusive = c.MaxInclusive;
                }
            }

            // Merge date bounds — take the tighter bound
            if (c.MinDate is not null)
            {
                if (i.MinDate is null || c.MinDate > i.MinDate)
                {
                    i.MinDate = c.MinDate;
                    i.MinDateInclusive = c.MinDateInclusive;
                }
            }
            if (c.MaxDate is not null)
            {
                if (i.MaxDate is null || c.MaxDate < i.MaxDate)
                {
                    i.MaxDate = c.MaxDate;
                    i.MaxDateInclusive = c.MaxDateInclusive;
                }
            }


            // Column references, the LIKE pattern and the length bounds are not compared; whatever
            // c carries simply overwrites i.
            if (c.MinColumnRef is not null) {
                i.MinColumnRef = c.MinColumnRef;
            }

            if (c.MaxColumnRef is not null) {
                i.MaxColumnRef = c.MaxColumnRef;
            }

            // Merge LIKE pattern and length bounds
            if (c.LikePattern is not null)
            {
                i.LikePattern = c.LikePattern;
            }
            if (c.MinLength is not null)
            {
                i.MinLength = c.MinLength;
            }
            if (c.MaxLength is not null)
            {
                i.MaxLength = c.MaxLength;
            }
        }

        /// <summary>
        /// With no database nothing is loaded. Otherwise schemas, user data types and tables are
        /// fetched, then PrepareMetadataAsync loads the columns and XML collections.
        /// </summary>
        private async Task LoadSchemaAsync(IDatabase? db, bool metadata)
        {
            if (db is null)
            {
                return;
            }

            db.FetchSchemas();
            db.FetchUserDataTypes();
            db.FetchTables(false);

            await PrepareMetadataAsync(db);

            foreach (var table in db.Tables)
            {
                _sourceTables[table.Name] = table;
            }
        }

        /// <summary>
        /// Columns come from one bulk fetch when the engine supports it, or from one fetch per
        /// table otherwise; XML schema collections are read afterwards in both cases.
        /// </summary>
        private async Task PrepareMetadataAsync(IDatabase db)
        {
            if (db.CanReadAllMetadataAtOnce)
            {
                db.FetchAllTableColumnsAtOnce();
            }
            else
            {
                // This engine cannot fetch ALL metadata at once.
                // So we have to fetch columns per table.
                db.Tables.ForEach(x => db.FetchSingleTableColumns(x, false));
            }

            await ReadXmlCollectionsAsync();
        }

        /// <summary>
        /// Selected names are matched by upper-casing both parent and name with ToUpperInvariant
        /// and joining them with the same resolved string on both sides, so the comparison ignores
        /// case; a null selection keeps every source table.
        /// </summary>
        private List<HashSet<Model.Table>> GroupTables(QualifiedName[]? selectedTables)
        {
            var selectedExact = selectedTables?.Select(x =>
                    $"{x.Parent.ToUpperInvariant()}{StringResolver.GetString(1332342697)}{x.Name.ToUpperInvariant()}")
                .ToHashSet();

            return _sourceDb!.Tables
                .Where(t => selectedExact == null || selectedExact.Contains(
                    $"{t.Name.Parent.ToUpperInvariant()}{StringResolver.GetString(1332342697)}{t.Name.Name.ToUpperInvariant()}"))
                .GroupByDependencies(
                    table => GetRelatedTables(table)
                    , true);
        }

        /// <summary>
        /// Yields the tables this table depends on: the targets of its foreign keys. Self
        /// references are skipped with EqualsSimple so a table never depends on itself, and targets
        /// missing from _sourceTables are skipped. A table without a metadata entry has no parents,
        /// and a parent referenced by two foreign keys is yielded twice.
        /// </summary>
        private IEnumerable<Model.Table> GetRelatedTables(Model.Table tab)
        {
            if (!_metadata!.TryGetValue(
                tab.Name,
                out var constraints))
            {
                yield break;
            }

            foreach (var cons in constraints)
            {
                if (cons.Type == ConstraintType.ForeignKey
                    && !tab.Name.EqualsSimple(cons.ReferencedTable)
                    && _sourceTables.TryGetValue(cons.ReferencedTable, out var table))
                {
                    yield return table;
                }
            }
        }

        /// <summary>
        /// Seeds one dependency group. Tables run in parallel up to MaxParallelOperations, and
        /// NoBuffering hands each worker one table at a time. Inside a worker the steps must stay
        /// in order, since row count, allocation, key seeding and non-key seeding each read what
        /// the step before produced.
        /// </summary>
        private ConcurrentBag<SeederTable> BuildTables(HashSet<Model.Table> tables)
        {
            var output = new ConcurrentBag<SeederTable>();

            Parallel.ForEach(
              Partitioner.Create(tables.AsEnumerable(),
                 EnumerablePartitionerOptions.NoBuffering),
              new ParallelOptions
              {
                  MaxDegreeOfParallelism = _options.MaxParallelOperations
              },
                table =>
                {
                    // tname stays null unless BuildColumns matched a target table.
                    var (sourceColumns, tname) = BuildColumns(table);

                    // The row count is fixed here, before any value exists; every later pass fills
                    // toward this number.
                    var numberOfRecords = GetRecordCount(sourceColumns);
                    var tableInfo = new SeederTable(
                        table.Name,
                        numberOfRecords,
                        sourceColumns,
                        BuildConstraints(table)
                    );

                    // Storage is allocated for all columns before any seeding pass adds values.
                    AllocateColumns(tableInfo);
                    if (tname != null)
                    {
                        tableInfo.TargetName = tname;
                    }

                    // Case-insensitive index shared by both passes, so constraints that reference
                    // another column can read that column's already generated values.
                    var colMap = tableInfo.Columns.ToDictionary(
                        s => s.Name,
                        StringComparer.OrdinalIgnoreCase);

                    // Key columns are seeded first: SeedNonKeyColumns sizes itself on the key
                    // column counts, and column-reference bounds may read key values.
                    SeedKeyColumns(tableInfo, colMap);
                    SeedRemainingColumns(tableInfo, colMap);

                    output.Add(tableInfo);
                    // Registering inside the worker makes the table visible as a parent to
                    // foreign-key filling of later groups; for tables of the same group it depends
                    // on timing whether this entry exists yet.
                    _seederTables.TryAdd(tableInfo.Name, tableInfo);
                });

            // The results are copied into a fresh bag with the same content; enumeration order is
            // whatever ConcurrentBag yields.
            var result = new ConcurrentBag<SeederTable>();
            foreach (var tableInfo in output)
            {
                result.Add(tableInfo);
            }

            return result;
        }
        /// <summary>
        /// Builds the seeder column descriptors and finds the target table name. Each key lookup
        /// defaults to an empty set, so a table with no keys gets every key flag false; a column's
        /// flags come only from those lookups and its own Incrementing flag.
        /// </summary>
        private (
            IReadOnlyList<SeederTableColumn> SourceColumns,
            QualifiedName? targetTableName)
            BuildColumns(Model.Table t)
        {
            var relationColumns = _foreignKeyColumns
                .GetValueOrDefault(t.Name) ?? FrozenSet<string>.Empty;
            var pks = _primaryKeyColumns
                .GetValueOrDefault(t.Name) ?? FrozenSet<string>.Empty;
            var uks = _uniqueKeyColumns
                .GetValueOrDefault(t.Name) ?? FrozenSet<string>.Empty;
            var selfRefCols = _selfReferenceColumns
                .GetValueOrDefault(t.Name) ?? FrozenSet<string>.Empty;
            var checkConstraints = _checkConstraints
                .GetValueOrDefault(t.Name);

            // --- Target name lookup ---
            FrozenDictionary<
                string,
                TableColumn>? targetColumnNames = null;
            QualifiedName? targetTableName = null;

            // Target matching tries in turn the custom name from options, its snake-cased form,
            // the source name, its snake-cased form, then a name-only match. A default tuple, with
            // both fields null, marks "not found" between the steps.
            if (_targetTables.Count > 0)
            {
                (QualifiedName TableName, FrozenDictionary<string, TableColumn> Columns) targetTable = default;

                // Get custom table output name if it has any
                if ((_options.TargetTableNames?.TryGetValue(t.Name, out var usCust) ?? false)
                    && usCust != null
                    && !_targetTables.TryGetValue(usCust, out targetTable))
                {
                    // Reached only when a custom name exists and its exact form is not a key of
                    // _targetTables.
                    _targetTables.TryGetValue(usCust.SnakeCased(), out targetTable);
                }

                if (targetTable.TableName is null
                    && targetTable.Columns is null
                    && !_targetTables.TryGetValue(t.Name, out targetTable))
                {
                    _targetTables.TryGetValue(t.Name.SnakeCased(), out targetTable);
                }

                // Name-only fallback: only the snake-cased table name is compared, ignoring the
                // schema, and the match is used only when exactly one target has that name;
                // Take(2) is enough to tell one match from several. Two targets in different
                // schemas with the same name give no match.
                if (targetTable.TableName is null && targetTable.Columns is null)
                {
                    var simpleName = t.Name.SnakeCased().Name;
                    var fuzzyMatches = _targetTables
                        .Where(kvp =>
                            kvp.Key.Name == simpleName)
                        .Take(2)
                        .ToArray();
                    if (fuzzyMatches.Length == 1)
                    {
                        targetTable = fuzzyMatches[0].Value;
                    }
                }

                if (targetTable.TableName is not null || targetTable.Columns is not null)
                {
                    targetTableName = targetTable.TableName;
                    targetColumnNames = targetTable.Columns;
                }
            }

            // --- Column building per primitive-parented column ---
            List<SeederTableColumn> columns = new(t.Columns.Length);

            foreach (var column in t.Columns)
            {
                // Computed columns get no descriptor, so they are never allocated or seeded.
                if (column.IsComputed)
                {
                    continue;
                }

                var incrementing = column.Incrementing;
                var incrementingSequence = column.IncrementingSequence;
                // An incrementing column counts as a key even without a primary key constraint, so
                // SeedKeyColumns fills it and GetRecordCount may size the table on it.
                var isKey = incrementing || pks.Contains(column.Name);
                var isForeign = relationColumns.Contains(column.Name);
                var isUnique = uks.Contains(column.Name);
                // Self-reference requires the column to also be a foreign key of this table.
                var selfRef = isForeign && selfRefCols.Contains(column.Name);

                string? targetColumnName = null;
                var targetDataType = column.DataType;
                // The target column is matched by exact name, then by snake-cased name; without a
                // match the target name stays null and the source type is kept as the target type.
                if (targetColumnNames != null)
                {
                    TableColumn? targetCol = null;
                    if (!targetColumnNames.TryGetValue(column.Name, out targetCol))
                    {
                        targetColumnNames.TryGetValue(
                            CasingExtensions.ToSnakeCase(column.Name),
                            out targetCol);
                    }

                    if (targetCol != null)
                    {
                        targetColumnName = targetCol.Name;
                        targetDataType = targetCol.DataType;
                    }
                }

                // --- CHECK constraint attachment ---
                TableColumnConstraint? checkConstraint = null;
                checkConstraints?.TryGetValue(
                    column.Name,
                    out checkConstraint);

                // IsKeyOrIncrementing is the flag FillForeignKeyColumns requires on a parent
                // column before copying from it. A semantic kind is detected from the column name
                // only for character types; every other type gets None, which routes it to plain
                // random generation.
                columns.Add(new SeederTableColumn
                {
                    Name = column.Name,
                    TargetName = targetColumnName,
                    DataType = column.DataType,
                    TargetDataType = targetDataType,
                    Precision = column.DataType.Precision,
                    IsPrimaryKey = isKey,
                    IsForeignKey = isForeign,
                    IsUniqueKey = isUnique,
                    IsIncrementing = incrementing,
                    IsIncrementingSequence = incrementingSequence,
                    IsSelfReferencing = selfRef,
                    NotNull = column.NotNull,
                    IsKeyOrIncrementing =
                        incrementing || isKey || isForeign || isUnique,
                    CheckConstraint = checkConstraint,
                    SemanticKind = column.DataType.ColumnType is
                        ColumnType.CHAR or
                        ColumnType.VARCHAR or
                        ColumnType.VARCHARMAX_mssql or
                        ColumnType.NCHAR or
                        ColumnType.NVARCHAR or
                        ColumnType.NVARCHARMAX_mssql or
                        ColumnType.TEXT or
                        ColumnType.TINYTEXT_mysql or
                        ColumnType.MEDIUMTEXT_mysql or
                        ColumnType.LONGTEXT_mysql or
                        ColumnType.NTEXT or
                        ColumnType.CITEXT or
                        ColumnType.ENUM or
                        ColumnType.SET_mysql or
                        ColumnType.CSTRING
                        ? SemanticKindDetector.FromColumnName(column.Name)
                        : SemanticKind.None
                });
            }

            return (columns, targetTableName);
        }
        /// <summary>
        /// Converts the table's foreign, primary and unique key constraints into seeder form,
        /// resolving each column to its own name and type. A foreign key whose referenced table is
        /// missing from _sourceTables is dropped, an unknown column throws from ToRelationColumn,
        /// and the constraint name is left empty. A table without a metadata entry gets an empty
        /// list.
        /// </summary>
        private List<SeederTableContraints> BuildConstraints(
            Model.Table tableMetaData)
        {
            if (!_metadata!.TryGetValue(
                tableMetaData.Name,
                out var tableConstraints))
            {
                return [];
            }

            List<SeederTableContraints> constraints =
                new(tableConstraints.Length);
            foreach (var c in tableConstraints)
            {
                if (c.Type == ConstraintType.ForeignKey &&
                    _sourceTables!.TryGetValue(c.ReferencedTable, out var fkTab))
                {
                    // Local and referenced columns keep their positional order, which
                    // MapForeignKeys later relies on to pair them by index.
                    constraints.Add(new SeederTableContraints(
                        tableMetaData.Name,
                        string.Empty,
                        ConstraintType.ForeignKey,
                        [.. c.ForeignKeyColumns
                            .Select(x =>
                                ToRelationColumn(tableMetaData, x.AsString))],
                        c.ReferencedTable,
                        [.. c.ReferencedColumns
                            .Select(y =>
                                ToRelationColumn(fkTab, y.AsString))]
                    ));
                }
                else if (c.Type is
                    ConstraintType.PrimaryKey or
                    ConstraintType.UniqueKey)
                {
                    // The primary and unique column lists are concatenated, so one call serves
                    // both constraint kinds.
                    constraints.Add(
                        new SeederTableContraints(
                            tableMetaData.Name,
                            string.Empty,
                            c.Type,
                            ToRelationColumns(
                                tableMetaData,
                                c.PrimaryKeyColumns
                                    .Concat(c.UniqueColumns)),
                            null,
                            [])
                    );
                }
            }
            return constraints;
        }

        /// <summary>
        /// First seeding pass: fills primary and unique key columns to table.Count, preferring
        /// check-constraint values and falling back to type-driven generation. Foreign-key columns
        /// are skipped unless they reference their own table, since they are meant to receive
        /// copies of parent keys later.
        /// </summary>
        private void SeedKeyColumns(
            SeederTable table,
            Dictionary<string, SeederTableColumn> columns)
        {
            foreach (var column in table.Columns)
            {
                if (!column.IsPrimaryKey && !column.IsUniqueKey)
                {
                    continue;
                }
                if (column.IsForeignKey && !column.IsSelfReferencing)
                {
                    continue;
                }

                var numberOfRecords = table.Count;
                var consAllowedValues = column.CheckConstraint?.AllowedNumeric;
                // Allowed values are cycled in order so the first ones are distinct: allowed
                // {1,2,3} with 5 rows gives 1,2,3,1,2. GetRecordCount caps the count at the list
                // length when this column is the one that decides it, which then avoids repeats.
                if (consAllowedValues != null && consAllowedValues.Length > 0)
                {
                    var scale = GetScale(column);
                    for (var x = 0; x < numberOfRecords; x++)
                    {
                        AddNumericValue(
                            column,
                            consAllowedValues[x % consAllowedValues.Length],
                            scale);
                    }
                    continue;
                }

                var consAllowedStrings = column.CheckConstraint?.AllowedStrings;
                if (consAllowedStrings != null && consAllowedStrings.Length > 0)
                {
                    for (var x = 0; x < numberOfRecords; x++)
                    {
                        column.AddString(
                            consAllowedStrings[x % consAllowedStrings.Length]);
                    }
                    continue;
                }

                var checkConstraint = column.CheckConstraint;
                // Dates are spread evenly instead of drawn at random. Example: a 10-day range with
                // 5 rows gives a 2-day step and values at days 0, 2, 4, 6 and 8. A missing bound
                // becomes 30 years ago or now, and capping the offset at totalTicks - 1 keeps
                // every value below the upper date.
                if (checkConstraint != null && checkConstraint.HasConstraint &&
                    (checkConstraint.MinDate is not null ||
                     checkConstraint.MaxDate is not null))
                {
                    var minDate = GetMinDate(checkConstraint) ?? DateTime.Now.AddYears(-30);
                    var maxDate = GetMaxDate(checkConstraint) ?? DateTime.Now;
                    var totalTicks = Math.Max(1, (maxDate - minDate).Ticks);
                    var step = numberOfRecords > 1 ? totalTicks / numberOfRecords : totalTicks;

                    for (var x = 0; x < numberOfRecords; x++)
                    {
                        column.AddDateTime(
                            minDate.AddTicks(Math.Min(step * x, totalTicks - 1)));
                    }
                    continue;
                }

                var constraint = column.CheckConstraint;
                // Numeric keys count up from the lower bound and wrap around: BETWEEN 10 AND 12
                // with 5 rows gives range 3 and the values 10, 11, 12, 10, 11. An exclusive bound
                // is moved one step inward by GetLowerBound or GetUpperBound; a missing lower
                // bound becomes 1 and a missing upper bound the row count.
                if (constraint != null && constraint.HasConstraint &&
                    (constraint.MinNumeric is not null || constraint.MaxNumeric is not null))
                {
                    var scale = GetScale(column);
                    var min = GetLowerBound(constraint, scale) ?? 1;
                    var max = GetUpperBound(constraint, scale) ?? numberOfRecords;
                    var range = Math.Max(
                        1,
                        (int)(max - min + 1));

                    for (var x = 0; x < numberOfRecords; x++)
                    {
                        AddNumericValue(
                            column,
                            min + (x % range),
                            scale);
                    }

                    continue;
                }

                // Type-driven fallback. Each row passes Index = x, counting from 1 to n, so the
                // generator sees the row position; the context is a copy per column.
                var values = _randContext! with
                {
                    TableName = table.Name,
                    ColumnName = column.Name,
                    ColumnType = column.DataType.ColumnType,
                    Precision = column.Precision,
                    Scale = column.DataType.Scale
                };

                // YEAR is stored as a 32-bit int, while UI4 joins the 64-bit group since unsigned
                // 32-bit values can exceed int.MaxValue.
                switch (column.DataType.ColumnType)
                {
                    case ColumnType.UI1:
                    case ColumnType.I1:
                    case ColumnType.I2:
                    case ColumnType.UI2:
                    case ColumnType.I3:
                    case ColumnType.UI3:
                    case ColumnType.I4:
                    case ColumnType.YEAR:
                    {
                        for (var x = 1; x <= numberOfRecords; x++)
                        {
                            column.AddInt32(
                                ToInt32(ValueGenerator.GetRandValue(
                                    values with { Index = x })));
                        }

                        break;
                    }
                    case ColumnType.UI4:
                    case ColumnType.I8:
                    case ColumnType.UI8:
                    {
                        for (var x = 1; x <= numberOfRecords; x++)
                        {
                            column.AddInt64(
                                ToInt64(ValueGenerator.GetRandValue(
                                    values with { Index = x })));
                        }

                        break;
                    }
                    case ColumnType.GUID:
                    {
                        for (var x = 1; x <= numberOfRecords; x++)
                        {
                            column.AddGuid(
                                ToGuid(ValueGenerator.GetRandValue(
                                    values with { Index = x })));
                        }
                        break;
                    }
                    case ColumnType.CHAR:
                    case ColumnType.VARCHAR:
                    case ColumnType.VARCHARMAX_mssql:
                    case ColumnType.NCHAR:
                    case ColumnType.NVARCHAR:
                    case ColumnType.NVARCHARMAX_mssql:
                    case ColumnType.TEXT:
                    case ColumnType.TINYTEXT_mysql:
                    case ColumnType.MEDIUMTEXT_mysql:
                    case ColumnType.LONGTEXT_mysql:
                    case ColumnType.NTEXT:
                    case ColumnType.CITEXT:
                    case ColumnType.ENUM:
                    case ColumnType.SET_mysql:
                    case ColumnType.CSTRING:
                    {
                        // A precision of zero or less means no length limit for semantic key
                        // values.
                        var maxStringLength = column.Precision > 0
                            ? column.Precision
                            : int.MaxValue;

                        for (var x = 1; x <= numberOfRecords; x++)
                        {
                            // Columns with a semantic kind get row-numbered values from
                            // GenerateSemanticKeyValue; others take the generator's value
                            // converted to string, which stays null when the generator returns
                            // null.
                            column.AddString(
                                column.SemanticKind == SemanticKind.None
                                    ? ToStringValue(ValueGenerator.GetRandValue(
                                        values with { Index = x }))
                                    : GenerateSemanticKeyValue(
                                        column.SemanticKind,
                                        x,
                                        maxStringLength));
                        }
                        break;
                    }
                    // Any other type is stored through AddValue exactly as the generator returns
                    // it.
                    default:
                        for (var x = 1; x <= numberOfRecords; x++)
                        {
                            column.AddValue(
                                ValueGenerator.GetRandValue(
                                    values with { Index = x }));
                        }
                        break;
                }
            }
        }

        // Seeds the columns that were not filled by the key pass
        private void SeedRemainingColumns(
            SeederTable table,
            Dictionary<string, SeederTableColumn> columns)
        {
            // With no keys every column, foreign keys included, is seeded with constraint or
            // random values at the full row count; otherwise SeedKeyedTable seeds around the
            // already filled key columns.
            if (table.KeysCount == 0)
            {
                // No keys → generate every column
                SeedColumns(table, table.Columns, columns);
            }
            else
            {
                // Has keys → seed around the key columns
                SeedKeyedTable(table, columns);
            }
        }

        // Sub-method for parent tables (have key columns)
        private void SeedKeyedTable(
            SeederTable table,
            Dictionary<string, SeederTableColumn> columns)
        {
            // Splits key-like columns into own primary keys and unique-only columns; a key column
            // that is also a foreign key falls into neither list.
            var keyColumns = new List<SeederTableColumn>();
            var uniqueColumns = new List<SeederTableColumn>();

            foreach (var column in
                table.Columns
                .Where(x => x.IsKeyOrIncrementing))
            {
                if (column.IsPrimaryKey &&
                    !column.IsForeignKey)
                {
                    keyColumns.Add(column);
                }
                else if (column.IsUniqueKey &&
                    !column.IsPrimaryKey &&
                    !column.IsForeignKey)
                {
                    uniqueColumns.Add(column);
                }
            }

            // True when any column is a foreign key, self-referencing or not, so every table with
            // at least one foreign key takes the SeedSelfReferencingTable path below.
            var hasSelfRef = table.Columns.Any(
                static x => x.IsForeignKey);

            // Seed the non-key columns up to the smallest seeded key column count
            if (keyColumns.Count == table.KeysCount - uniqueColumns.Count)
            {
                // Runs only when the counts match: KeysCount 3 with 2 own primary keys and 1
                // unique column gives 2 == 3 - 1. Primary key columns are the size reference, and
                // unique columns are used when there are none.
                SeedNonKeyColumns(
                    table,
                    keyColumns.Count > 0 ? keyColumns : uniqueColumns,
                    columns);
            }

            // Foreign-key columns are then topped up from their parents, and the remaining
            // non-unique columns are seeded at the full row count.
            if (hasSelfRef)
            {
                SeedSelfReferencingTable(
                    table,
                    columns,
                    keyColumns);
            }
        }

        /// <summary>
        /// Seeds every column that is neither primary nor unique, plain foreign keys included, at
        /// the smallest count among the given key columns, so a short key column limits the rows:
        /// key counts 100 and 80 give 80 values per column. A null or empty list seeds nothing.
        /// </summary>
        private void SeedNonKeyColumns(
            SeederTable table,
            List<SeederTableColumn> columns,
            Dictionary<string, SeederTableColumn> allColumns)
        {
            if (columns == null || columns.Count <= 0)
            {
                return;
            }
            // Count reads how many values a key column holds at this point, which the key pass has
            // already set.
            var minRecords = columns.Min(static x => x.Count);

            //Seed all other columns that are not keys
            SeederTableColumn[] otherColumns = [.. table.Columns
                    .Where(static n => !n.IsPrimaryKey && !n.IsUniqueKey)];

            SeedColumns(
                table,
                otherColumns,
                allColumns,
                minRecords);
        }
        /// <summary>
        /// Fills foreign-key columns through FillForeignKeyColumns first, then seeds the columns
        /// that are neither unique, nor mapped foreign keys, nor among keyColumns, at the full row
        /// count. The inner braces only scope the locals.
        /// </summary>
        private void SeedSelfReferencingTable(
            SeederTable table,
            Dictionary<string, SeederTableColumn> columns,
            List<SeederTableColumn> keyColumns)
        {
            // Map of FK column → parent key column
            var (fkColMap, fkParentMap) = MapForeignKeys(table);

            // Names of the key columns already seeded by the key pass, compared case-sensitively;
            // foreign-key columns are excluded separately through fkColMap.
            HashSet<string> seededSet = [];

            foreach (var c in keyColumns.Select(static x => x.Name))
            {
                seededSet.Add(c);
            }

            var seededSoFar = seededSet;
            {
                var otherColumns = table.Columns
                    .Where(x =>
                        !x.IsUniqueKey &&
                        !fkColMap.ContainsKey(x.Name) &&
                        !seededSoFar.Contains(x.Name))
                    .ToArray();

                // Filling foreign keys before the other columns lets a check constraint that
                // references a foreign-key column read its values.
                FillForeignKeyColumns(
                    fkColMap,
                    fkParentMap,
                    table,
                    columns);

                SeedColumns(
                    table,
                    otherColumns,
                    columns,
                    null);
            }
        }
        /// <summary>
        /// Runs foreign-key filling again, in parallel, over every table in the given groups that
        /// still has an empty column. FillForeignKeyColumns only touches short foreign-key columns,
        /// so other empty columns remain empty.
        /// </summary>
        private void FixForeignKeys(List<SeederTableGroup> tableGroups)
        {
            // ---------------------------------------------------------------
            // Second pass: for every table that still has an empty column,
            // wire its FK columns to the parent key values.
            // ---------------------------------------------------------------
            Parallel.ForEach(
                Partitioner.Create(
                    tableGroups.SelectMany(static tg => tg.Tables)
                        .Where(static t =>
                            t.Columns.Any(
                                static c => c.Count == 0)),
                    EnumerablePartitionerOptions.NoBuffering),
                new ParallelOptions { MaxDegreeOfParallelism = _options.MaxParallelOperations},
                FillTableForeignKeys);
        }

        /// <summary>
        /// Maps each foreign-key column to its constraint and to the referenced column at the same
        /// position: FK (a, b) referencing (x, y) gives a to x and b to y. A column without a
        /// partner at its position is skipped. Both maps ignore case, and when two constraints
        /// share a column the later one wins.
        /// </summary>
        private static (
            Dictionary<string, SeederTableContraints> FkColMap,
            Dictionary<string, string> FkParentMap) MapForeignKeys(
            SeederTable tableInfo)
        {
            Dictionary<
                    string,
                    SeederTableContraints> fkColMap =
                    new(
                        StringComparer
                            .OrdinalIgnoreCase);

            Dictionary<
                string,
                string> fkParentMap =
                new(
                    StringComparer
                        .OrdinalIgnoreCase);

            foreach (var constraint in
                tableInfo.Constraints)
            {
                if (constraint.Type !=
                    ConstraintType
                        .ForeignKey)
                {
                    continue;
                }

                for (var i = 0;
                    i <
                        constraint.Columns
                            .Length;
                    i++)
                {
                    var fkCol = constraint
                        .Columns[i].Name;
                    var pkCol = i <
                        constraint.ForeignColumns
                            .Length
                        ? constraint
                            .ForeignColumns[i]
                            .Name
                        : null;
                    if (pkCol is null)
                    {
                        continue;
                    }

                    fkColMap[fkCol] =
                        constraint;
                    fkParentMap[fkCol] =
                        pkCol;
                }
            }
            return (fkColMap, fkParentMap);
        }

        /// <summary>
        /// Tops up each short foreign-key column to the table's row count. Tier 0 uses the column's
        /// check constraint; tier 1 copies key values from the referenced column, taken from this
        /// same table for a self reference or from the registered parent table otherwise. Columns
        /// missing from the index or already full are skipped.
        /// </summary>
        private void FillForeignKeyColumns(
            Dictionary<string, SeederTableContraints> fkColMap,
            Dictionary<string, string> fkParentMap,
            SeederTable table,
            Dictionary<string, SeederTableColumn> columns)
        {
            var numberOfRecords = table.Count;

            foreach ((var fkName, var fkConstr) in fkColMap)
            {
                if (!columns.TryGetValue(
                    fkName,
                    out var fkCol) ||
                    fkCol.Count >= numberOfRecords)
                {
                    continue;
                }

                // Only the missing part is produced: 100 rows with 30 values present gives 70.
                var needed = numberOfRecords - fkCol.Count;

                // --- Tier 0: constraint check ---
                var constraint = fkCol.CheckConstraint;
                if (constraint != null &&
                    constraint.HasConstraint &&
                    TrySeedFromConstraint(
                        fkCol,
                        constraint,
                        needed,
                        columns))
                {
                    continue;
                }

                // --- Tier 1: parent reference ---
                var parentColName = fkParentMap[fkName];

                // A self reference is recognised by the referenced table name equalling this
                // table's own name; any other parent must already be registered in _seederTables,
                // so a parent in a later or still running group contributes nothing here.
                if (fkConstr.ForeignTableName ==
                    table.Name)
                {
                    // --- Same table: use parent's PK at the same index ---
                    if (columns.TryGetValue(
                        parentColName,
                        out var parentCol) &&
                        parentCol is not null &&
                        parentCol.IsKeyOrIncrementing &&
                        parentCol.Count > 0)
                    {
                        // Copies from the referenced column of this same table, passing the count
                        // still missing.
                        fkCol.CopyTypedFrom(
                            parentCol,
                            needed);
                    }
                    else
                    {
                        // Without a usable key column in this table the missing rows are filled
                        // with null values.
                        for (var i = 0;
                            i < needed;
                            i++)
                        {
                            fkCol.AddValue(
                                null);
                        }
                    }
                }
                else
                {
                    // --- Different table: resolve its PK and copy ---
                    if (_seederTables.TryGetValue(
                        fkConstr.ForeignTableName,
                        out var parentTable))
                    {
                        SeederTableColumn?
                            parentKey = null;

                        // The referenced column must be flagged IsKeyOrIncrementing; the first
                        // case-insensitive name match is used.
                        foreach (var col in
                            parentTable.Columns)
                        {
                            if (
                                string.Equals(
                                    col.Name,
                                    parentColName,
                                    StringComparison
                                        .OrdinalIgnoreCase)
                                && col
                                    .IsKeyOrIncrementing)
                            {
                                parentKey =
                                    col;
                                break;
                            }
                        }

                        // An empty or unmatched parent column leaves the child column short rather
                        // than filling it with nulls.
                        if (
                            parentKey is
                            { Count: > 0 })
                        {
                            fkCol.CopyTypedFrom(
                                parentKey,
                                needed);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Fills each given column with the row count: maxRecords when supplied, else table.Count.
        /// A check constraint that yields usable values wins; otherwise the column type chooses the
        /// converter. Unlike the key pass, every row reuses the same context without a row index.
        /// </summary>
        private void SeedColumns(
            SeederTable table,
            IEnumerable<SeederTableColumn> columns,
            Dictionary<string, SeederTableColumn> allColumns,
            int? maxRecords = null)
        {
            var numberOfRecords = maxRecords ?? table.Count;
            foreach (var column in columns)
            {
                // --- Constraint-aware generation (Tier 0) ---
                var constraint = column.CheckConstraint;
                // allColumns is passed on so column-reference bounds can read sibling values
                // seeded earlier in this table.
                if (constraint != null &&
                    constraint.HasConstraint &&
                    TrySeedFromConstraint(
                        column,
                        constraint,
                        numberOfRecords,
                        allColumns))
                {
                    continue;
                }

                // --- Default generation ---
                var values = _randContext! with
                {
                    TableName = table.Name,
                    ColumnName = column.Name,
                    ColumnType = column.DataType.ColumnType,
                    Precision = column.DataType.Precision,
                    Scale = column.DataType.Scale
                };

                switch (column.DataType.ColumnType)
                {
                    // --- Boolean / Bit ---
                    case ColumnType.BIT:
                    {
                        // BIT values are stored as Int32 through the same converter as the integer
                        // types.
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddInt32(
                                ToInt32(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Integers ---
                    case ColumnType.UI1:
                    case ColumnType.I1:
                    case ColumnType.I2:
                    case ColumnType.UI2:
                    case ColumnType.I3:
                    case ColumnType.UI3:
                    case ColumnType.I4:
                    case ColumnType.YEAR:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddInt32(
                                ToInt32(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Big Integers ---
                    case ColumnType.UI4:
                    case ColumnType.I8:
                    case ColumnType.UI8:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddInt64(
                                ToInt64(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Floating Point ---
                    case ColumnType.FLOAT:
                    case ColumnType.FLOAT_binprecision:
                    case ColumnType.DOUBLE:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddDouble(
                                ToDouble(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Decimal / Money ---
                    case ColumnType.DECIMAL:
                    case ColumnType.MONEY_FRAC4:
                    case ColumnType.MONEY_FRAC2:
                    case ColumnType.SMALLMONEY_mssql:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddDecimal(
                                ToDecimal(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Boolean ---
                    case ColumnType.BOOLEAN:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddBool(
                                ToBoolean(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- GUID ---
                    case ColumnType.GUID:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddGuid(
                                ToGuid(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Time ---
                    case ColumnType.TIME:
                    case ColumnType.TIMESPAN:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddValue(ValueGenerator.GetRandValue(values));
                        }
                        break;
                    }

                    // --- DateTime variants ---
                    case ColumnType.DATE:
                    case ColumnType.DATETIME:
                    case ColumnType.DATETIME2_mssql:
                    case ColumnType.TIMESTAMP:
                    case ColumnType.SMALLDATETIME_mssql:
                    case ColumnType.TIMESTAMP_WITH_TZ:
                    {
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddDateTime(
                                ToDateTime(ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Strings ---
                    case ColumnType.CHAR:
                    case ColumnType.VARCHAR:
                    case ColumnType.VARCHARMAX_mssql:
                    case ColumnType.NCHAR:
                    case ColumnType.NVARCHAR:
                    case ColumnType.NVARCHARMAX_mssql:
                    case ColumnType.TEXT:
                    case ColumnType.TINYTEXT_mysql:
                    case ColumnType.MEDIUMTEXT_mysql:
                    case ColumnType.LONGTEXT_mysql:
                    case ColumnType.NTEXT:
                    case ColumnType.CITEXT:
                    case ColumnType.ENUM:
                    case ColumnType.SET_mysql:
                    case ColumnType.CSTRING:
                    {
                        // Semantic values are cut to the column precision, so a 40-character value
                        // in a VARCHAR(30) keeps its first 30 characters; a precision of zero or
                        // less means no cut.
                        if (column.SemanticKind != SemanticKind.None)
                        {
                            var maxStringLength = column.DataType.Precision > 0
                                ? column.DataType.Precision
                                : int.MaxValue;
                            for (var x = 0; x < numberOfRecords; x++)
                            {
                                var generatedValue = SemanticGenerator.GenerateOne(
                                    column.SemanticKind);
                                column.AddString(
                                    generatedValue.Length <= maxStringLength
                                        ? generatedValue
                                        : generatedValue[..maxStringLength]);
                            }
                        }
                        else
                        {
                            // values.Precision equals the column precision here, so this is that
                            // precision floored at 1: VARCHAR(50) passes 50 to StringPool.Get, an
                            // unset precision of -1 passes 1.
                            var precision = Math.Max(
                                1,
                                Math.Min(
                                    values.Precision,
                                    column.DataType.Precision));

                            for (var x = 0; x < numberOfRecords; x++)
                            {
                                column.AddString(StringPool.Get(precision));
                            }
                        }
                        break;
                    }

                    // --- Binary ---
                    case ColumnType.VARBIT:
                    case ColumnType.BINARY:
                    case ColumnType.VARBINARY:
                    case ColumnType.VARBINARYMAX_mssql:
                    case ColumnType.IMAGE_mssql:
                    case ColumnType.BLOB:
                    case ColumnType.TINYBLOB_mysql:
                    case ColumnType.MEDIUMBLOB_mysql:
                    case ColumnType.LONGBLOB_mysql:
                    case ColumnType.TIMESTAMP_BIN:
                    case ColumnType.RAW_ora:
                    case ColumnType.LONG_RAW_ora:
                    case ColumnType.BFILE_ora:
                    {
                        // ToBytes yields null for any generator result that is not a byte array.
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddBlob(ToBytes(
                                ValueGenerator.GetRandValue(values)));
                        }
                        break;
                    }

                    // --- Fallback ---
                    default:
                    {
                        // Types without their own case are stored through AddValue as the
                        // generator returns them.
                        for (var x = 0; x < numberOfRecords; x++)
                        {
                            column.AddValue(
                                ValueGenerator.GetRandValue(values));
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Attempts to generate column values using check constraint bounds (Tier 0 — highest priority).
        /// Honors MinNumeric/MaxNumeric, MinDate/MaxDate, MinLength/MaxLength, LIKE patterns,
        /// and the column precision cap. Returns false if constraint has no usable bounds
        /// for the column's data type.
        /// </summary>
        /// <param name="column">The seeder column being filled.</param>
        /// <param name="c">The check-constraint metadata (bounds, LIKE patterns, etc.).</param>
        /// <param name="n">The number of rows to generate for this column in this pass.</param>
        /// <param name="all">Case-insensitive index of the table's columns, used to resolve column-reference bounds.</param>
        /// <returns>
        /// <see langword="true"/> when the constraint provided usable bounds and values
        /// were generated for this pass; otherwise <see langword="false"/> to let the caller
        /// fall back to type-driven generation.
        /// </returns>
        private static bool TrySeedFromConstraint(
            SeederTableColumn column,
            TableColumnConstraint c,
            int n,
            Dictionary<string, SeederTableColumn>? all)
        {
            // Random.Shared can be used from the parallel workers without locking.
            var rng = Random.Shared;
            var scale = GetScale(column);

            // --- Numeric bounds from the column precision ---
            var low = column.DataType.Precision > 0
                ? -(Math.Pow(10, column.DataType.Precision - Math.Max(scale, 0))
                    - Math.Pow(10, -scale))
                : double.MinValue;
            // Precision caps numbers at the largest value with that many digits: precision 5 and
            // scale 2 give 10^3 - 0.01 = 999.99, and low is its negative. Without a precision the
            // whole double range applies.
            var high = column.DataType.Precision > 0
                ? Math.Pow(10, column.DataType.Precision - Math.Max(scale, 0))
                    - Math.Pow(10, -scale)
                : double.MaxValue;

            // --- Length bounds for string columns ---
            if (c.MinLength is not null || c.MaxLength is not null)
            {
                // Missing length bounds default to 1 and 20, the upper one is capped by precision,
                // and a minimum above the maximum is lowered to it. Example: MaxLength 50 on
                // VARCHAR(10) gives lengths 1 to 10; the +1 makes Next's exclusive upper bound
                // inclusive.
                var minLength = Math.Max(c.MinLength ?? 1, 0);
                var maxLength = Math.Min(
                    c.MaxLength ?? 20,
                    column.DataType.Precision > 0
                        ? column.DataType.Precision
                        : 20);

                if (minLength > maxLength) { minLength = maxLength; }

                for (var i = 0; i < n; i++)
                {
                    column.AddString(
                        StringPool.Get(rng.Next(minLength, maxLength + 1)));
                }
                return true;
            }

            // --- Allowed string values ---
            if (c.AllowedStrings is { Length: > 0 } strs)
            {
                // Allowed lists are sampled at random here, unlike the cycling in the key pass, so
                // values can repeat.
                for (var i = 0; i < n; i++)
                {
                    column.AddString(strs[rng.Next(strs.Length)]);
                }
                return true;
            }

            // --- Allowed numeric values ---
            if (c.AllowedNumeric is { Length: > 0 } nums)
            {
                for (var i = 0; i < n; i++)
                {
                    AddNumericValue(
                        column,
                        nums[rng.Next(nums.Length)],
                        scale);
                }
                return true;
            }

            // --- Allowed date values ---
            if (c.AllowedDates is { Length: > 0 } dates)
            {
                for (var i = 0; i < n; i++)
                {
                    column.AddDateTime(
                        dates[rng.Next(dates.Length)]);
                }
                return true;
            }

            // --- Column-reference bounds ---
            if (c.MinColumnRef is not null || c.MaxColumnRef is not null)
            {
                // Bounds come from other columns of the same row. A referenced column that is
                // missing or still empty counts as absent, and when both are absent this block
                // falls through to the plain bounds below.
                SeederTableColumn? refMin = null;
                SeederTableColumn? refMax = null;

                all?.TryGetValue(
                    c.MinColumnRef ?? string.Empty,
                    out refMin);
                all?.TryGetValue(
                    c.MaxColumnRef ?? string.Empty,
                    out refMax);

                if (refMin?.Count == 0)
                {
                    refMin = null;
                }
                if (refMax?.Count == 0)
                {
                    refMax = null;
                }

                if (column.DataType.ColumnType is
                    ColumnType.DATE or
                    ColumnType.DATETIME or
                    ColumnType.DATETIME2_mssql or
                    ColumnType.TIMESTAMP or
                    ColumnType.TIMESTAMP_WITH_TZ)
                {
                    if (refMin is not null || refMax is not null)
                    {
                        var minOffsetDays = c.MinColumnRefOffsetDays;
                        for (var i = 0; i < n; i++)
                        {
                            // Row i reads row i of each reference, or its last row when the
                            // reference is shorter: 3 reference values and 5 rows give indices 0,
                            // 1, 2, 2, 2.
                            var refIndex = Math.Min(
                                i,
                                Math.Min(
                                    refMin is not null ? refMin.Count - 1 : int.MaxValue,
                                    refMax is not null ? refMax.Count - 1 : int.MaxValue));

                            var lowBound = GetMinDate(c);
                            var highBound = GetMaxDate(c);

                            // Each end is the reference value or the constraint bound, defaulting
                            // to 30 years back and 10 years ahead; an inverted pair is swapped,
                            // then both ends are clamped to the constraint, and a still inverted
                            // range collapses to its low date.
                            var lowDate = refMin is not null
                                ? (DateTime)(refMin.GetBoxed(refIndex)
                                    ?? DateTime.Now.AddYears(-30))
                                : lowBound ?? DateTime.Now.AddYears(-30);

                            var highDate = refMax is not null
                                ? (DateTime)(refMax.GetBoxed(refIndex)
                                    ?? DateTime.Now.AddYears(10))
                                : highBound ?? DateTime.Now.AddYears(10);

                            if (lowDate > highDate)
                            {
                                (lowDate, highDate) = (highDate, lowDate);
                            }

                            if (lowBound is not null && lowDate < lowBound)
                            {
                                lowDate = lowBound.Value;
                            }

                            if (highBound is not null && highDate > highBound.Value)
                            {
                                highDate = highBound.Value;
                            }

                            if (lowDate > highDate)
                            {
                                highDate = lowDate;
                            }

                            var totalTicksDate = Math.Max(
                                1,
                                (highDate - lowDate).Ticks);

                            // MinColumnRefOffsetDays is turned into ticks at 864,000,000,000 per
                            // day and used as the smallest random offset, so a positive offset
                            // keeps the value at least that many days after the low date; the
                            // result is then capped at the high date.
                            var genDate = lowDate.AddTicks(
                                rng.NextInt64(
                                    Math.Min(
                                        minOffsetDays > 0
                                            ? minOffsetDays * 864_000_000_000L
                                            : 0,
                                        totalTicksDate),
                                    totalTicksDate));

                            if (genDate > highDate)
                            {
                                genDate = highDate;
                            }

                            column.AddDateTime(genDate);
                        }
                        return true;
                    }
                }

                if (refMin is not null || refMax is not null)
                {
                    for (var i = 0; i < n; i++)
                    {
                        var refIndex = Math.Min(
                            i,
                            Math.Min(
                                refMin is not null ? refMin.Count - 1 : int.MaxValue,
                                refMax is not null ? refMax.Count - 1 : int.MaxValue));
                        var lowBoundVal = GetLowerBound(c, scale);
                        var highBoundVal = GetUpperBound(c, scale);
                        var lowValue = refMin is not null
                            ? Convert.ToDouble(refMin.GetBoxed(refIndex))
                            : lowBoundVal ?? low;
                        var highValue = refMax is not null
                            ? Convert.ToDouble(refMax.GetBoxed(refIndex))
                            : highBoundVal ?? high;

                        if (lowValue > highValue)
                        {
                            (lowValue, highValue) = (highValue, lowValue);
                        }

                        if (lowBoundVal is not null && lowValue < lowBoundVal)
                        {
                            lowValue = lowBoundVal.Value;
                        }

                        if (highBoundVal is not null && highValue > highBoundVal)
                        {
                            highValue = highBoundVal.Value;
                        }

                        lowValue = Math.Clamp(lowValue, low, high);
                        highValue = Math.Clamp(highValue, low, high);

                        if (lowValue > highValue)
                        {
                            highValue = lowValue;
                        }

                        AddNumericValue(
                            column,
                            rng.NextDouble() * (highValue - lowValue) + lowValue,
                            scale);
                    }
                    return true;
                }
            }

            // --- Numeric range (bounds already include column precision cap) ---
            if (c.MinNumeric is not null || c.MaxNumeric is not null)
            {
                // A missing side defaults to 0 or 10000: CHECK (x > 0) at scale 0 gives 1..10000,
                // and on a precision-3 column the top is clamped to 999.
                var lowNum = GetLowerBound(c, scale) ?? 0;
                var highNum = GetUpperBound(c, scale) ?? 10000;
                lowNum = Math.Clamp(lowNum, low, high);
                highNum = Math.Clamp(highNum, low, high);
                if (lowNum > highNum) { highNum = lowNum; }

                for (var i = 0; i < n; i++)
                {
                    AddNumericValue(
                        column,
                        rng.NextDouble() * (highNum - lowNum) + lowNum,
                        scale);
                }
                return true;
            }

            // --- Date range ---
            if (c.MinDate is not null || c.MaxDate is not null)
            {
                // A missing lower date falls back to a fixed start date and a missing upper date
                // to now; NextInt64's exclusive upper bound keeps every value below the upper
                // date.
                var lowDate = GetMinDate(c) ?? new DateTime(1990, 1, 1);
                var highDate = c.MaxDate ?? DateTime.Now;
                var totalTicks = Math.Max(1, (highDate - lowDate).Ticks);
                for (var i = 0; i < n; i++)
                {
                    column.AddDateTime(
                        lowDate.AddTicks(
                            rng.NextInt64(0, totalTicks)));
                }
                return true;
            }

            // --- LIKE pattern ---
            if (c.LikePattern is not null)
            {
                for (var i = 0; i < n; i++)
                {
                    column.AddString(GenerateLikeValue(c.LikePattern, rng));
                }
                return true;
            }

            // No rule produced values, so the caller falls back to type-driven generation.
            return false;
        }

        /// <summary>
        /// Generates a value matching a LIKE pattern with % and _ wildcards.
        /// Splits at % boundaries — literal segments are returned as-is,
        /// _ positions get random alphabetic characters.
        /// </summary>
        private static string GenerateLikeValue(string pattern, Random rng)
        {
            // A pattern containing both '@' and '.' is treated as an e-mail address and answered
            // with a semantic e-mail value instead of matching the pattern.
            if (pattern.Contains('@') &&
                pattern.Contains('.'))
            {
                return SemanticGenerator.GenerateOne(
                    SemanticKind.Email,
                    rng);
            }

            // Simple patterns: literal prefix, suffix or infix
            if (!pattern.StartsWith('%') && pattern.EndsWith('%'))
            {
                // Prefix pattern: "AB%" gives "AB" followed by StringPool.Get(8), aiming at 10
                // characters in total; a literal of 10 or more characters still gets
                // StringPool.Get(1).
                var literal = pattern.TrimEnd('%');
                return $"{literal}{StringPool.Get(Math.Max(1, 10 - literal.Length))}";
            }
            // Suffix pattern with only a leading percent sign: "%xyz" gives StringPool.Get(7)
            // followed by "xyz".
            if (pattern.StartsWith('%') && !pattern.EndsWith('%')
                && !pattern[1..].Contains('%'))
            {
                var literal = pattern.TrimStart('%');
                return $"{StringPool.Get(Math.Max(1, 10 - literal.Length))}{literal}";
            }
            // Infix pattern: "%mid%" gives StringPool.Get(3), "mid" and StringPool.Get(3); a
            // pattern made only of percent signs falls through.
            if (pattern.StartsWith('%') && pattern.EndsWith('%'))
            {
                var inner = pattern.Trim('%');
                if (inner.Length > 0)
                {
                    return $"{StringPool.Get(3)}{inner}{StringPool.Get(3)}";
                }
            }

            // A pattern of underscores only, such as "___", becomes StringPool.Get(3).
            if (!pattern.Contains('%'))
            {
                // Pure _ pattern
                if (pattern.All(static c => c == '_'))
                {
                    return StringPool.Get(pattern.Length);
                }
            }

            // Contains literal text — fill _ with random chars
            if (!pattern.Contains('%'))
            {
                // Without a percent sign, trailing underscores are dropped and StringPool.Get is
                // called with the underscore count: "AB__" gives "AB" plus StringPool.Get(2). Any
                // other mix that contains a percent sign ends at StringPool.Get(10).
                var len = pattern.Count(static c => c == '_');
                return pattern.TrimEnd('_') + StringPool.Get(len);
            }

            // Fallback
            return StringPool.Get(10);
        }
        /// <summary>
        /// Decides the table's row count from its primary and unique key columns only. The first
        /// key column whose check constraint gives a size decides at once; otherwise the key column
        /// with the smallest known precision and no scale sets the limit. With no such column
        /// NumberOfRecords is used, and every result is at most NumberOfRecords.
        /// </summary>
        private int GetRecordCount(IReadOnlyList<SeederTableColumn> columns)
        {
            SeederTableColumn? c = null;

            foreach (var col in columns)
            {
                if (!col.IsPrimaryKey && !col.IsUniqueKey)
                {
                    continue;
                }

                // --- Constraint-aware sizing first ---
                var constraint = col.CheckConstraint;
                // Constraint sizing returns immediately, so a later key column never overrides the
                // first one that has a usable constraint.
                if (constraint != null && constraint.HasConstraint)
                {
                    // Explicit allowed values — most accurate
                    if (constraint.AllowedNumeric is { Length: > 0 } a)
                    {
                        return Math.Min(
                            a.Length,
                            _options.NumberOfRecords);
                    }
                    if (constraint.AllowedStrings is { Length: > 0 } s)
                    {
                        return Math.Min(
                            s.Length,
                            _options.NumberOfRecords);
                    }

                    // Numeric range from CHECK constraint — max distinct integers in range
                    if (constraint.MinNumeric is not null ||
                        constraint.MaxNumeric is not null)
                    {
                        // Counts whole numbers in the range, ignoring inclusivity: Min 10 and Max
                        // 20 give 11 rows; a missing side defaults to 0 or 10000.
                        var rangeMin = constraint.MinNumeric ?? 0;
                        var rangeMax = constraint.MaxNumeric ?? 10000;
                        return (int)Math.Clamp(
                            Math.Floor(rangeMax - rangeMin) + 1,
                            1,
                            _options.NumberOfRecords);
                    }

                    // Date range from CHECK constraint — max distinct days
                    if (constraint.MinDate is not null ||
                        constraint.MaxDate is not null)
                    {
                        // Counts days in the range with defaults of 30 years back and 10 years
                        // ahead: a one-week range gives 7 + 1 = 8 rows.
                        var rangeMin = constraint.MinDate ?? DateTime.Now.AddYears(-30);
                        var rangeMax = constraint.MaxDate ?? DateTime.Now.AddYears(10);
                        return (int)Math.Clamp((rangeMax - rangeMin).TotalDays + 1, 1, _options.NumberOfRecords);
                    }
                }

                // --- Type-driven sizing (fallback for unconstrained columns) ---
                if (col.DataType is { Precision: > -1, Scale: <= 0 })
                {
                    // The narrowest column wins: between a precision-10 integer key and a CHAR(3)
                    // key, CHAR(3) decides.
                    if (c == null || col.DataType.Precision < c.DataType.Precision)
                    {
                        c = col;
                    }
                }
            }

            if (c == null)
            {
                return _options.NumberOfRecords;
            }

            var dataType = c.DataType;

            // --- Numeric columns: cap to max unique values for that type ---
            if (NumericKeyTypes.Contains(dataType.ColumnType))
            {
                // Integer and other numeric key types are capped by distinct values rather than by
                // the string formula below.
                return GetMaxDistinctValues(dataType);
            }

            // --- Character columns: limit the chance of collisions ---
            var maxRecords = dataType.ColumnType is
                ColumnType.VARCHAR or
                ColumnType.VARCHARMAX_mssql or
                ColumnType.NVARCHAR or
                ColumnType.NVARCHARMAX_mssql
                ? Math.Pow(20, dataType.Precision)
                : Math.Pow(
                    10,
                    dataType.Precision);

            // A VARCHAR-like type of precision p offers 20^p values, other types 10^p, and the row
            // count grows with the square root of that space. Example VARCHAR(3): 20^3 = 8000,
            // -ln(0.99) ≈ 0.01005, sqrt(2·8000·0.01005 + 0.25) ≈ 12.69, (12.69 - 0.5) / 2 ≈ 6.09,
            // so 6 rows. CHAR(2) gives floor(0.50) = 0 rows.
            var risk = -Math.Log(0.99);

            return Math.Min(
                (int)Math.Floor((Math.Sqrt(2 * maxRecords * risk + 0.25)
                    - 0.5) / 2),
                _options.NumberOfRecords);
        }

        /// <summary>
        /// Caps rows at the distinct values the integer type holds, further limited by its digit
        /// count, minus one. I2 with precision 5 gives min(32768, 100000) - 1 = 32767; I4 with
        /// precision 3 gives 999; precision 0 gives 0. Types without a case use the long maximum.
        /// </summary>
        private int GetMaxDistinctValues(ColumnDataType dataType)
        {
            double max;
            switch (dataType.ColumnType)
            {
                case ColumnType.I1:
                    max = 128;
                    break;
                case ColumnType.I2:
                    max = 32768;
                    break;
                case ColumnType.I3:
                    max = 8388608;
                    break;
                case ColumnType.I4:
                    max = 2147483648d;
                    break;
                case ColumnType.UI1:
                    max = 255;
                    break;
                case ColumnType.UI2:
                    max = 65535;
                    break;
                case ColumnType.UI3:
                    max = 16777215;
                    break;
                case ColumnType.UI4:
                    max = 4294967295d;
                    break;
                default:
                    max = 9223372036854775807;
                    break;
            }

            // Results above int.MaxValue become int.MaxValue before NumberOfRecords caps them.
            var decMax = Math.Min(max, Math.Pow(10, dataType.Precision)) - 1;
            return Math.Min(
                decMax > int.MaxValue
                    ? int.MaxValue
                    : (int)decMax,
                _options.NumberOfRecords
            );
        }

        /// <summary>
        /// Stores a double in the column's storage type. Integer casts drop the fraction toward
        /// zero (3.9 gives 3, -3.9 gives -3); BIT and BOOLEAN map any nonzero value to 1 or true;
        /// every other type becomes a decimal rounded to the column scale, and that decimal cast
        /// throws OverflowException outside decimal's range.
        /// </summary>
        private static void AddNumericValue(
            SeederTableColumn column,
            double val,
            int scale)
        {
            if (column.DataType.ColumnType is
                ColumnType.I1 or
                ColumnType.UI1 or
                ColumnType.I2 or
                ColumnType.UI2 or
                ColumnType.I3 or
                ColumnType.UI3 or
                ColumnType.I4 or
                ColumnType.YEAR)
            {
                column.AddInt32((int)val);
            }
            else if (column.DataType.ColumnType is
                ColumnType.I8 or
                ColumnType.UI4 or
                ColumnType.UI8)
            {
                column.AddInt64((long)val);
            }
            else if (column.DataType.ColumnType is
                ColumnType.FLOAT or
                ColumnType.FLOAT_binprecision or
                ColumnType.DOUBLE)
            {
                column.AddDouble(val);
            }
            else if (column.DataType.ColumnType == ColumnType.BIT)
            {
                column.AddInt32(val != 0 ? 1 : 0);
            }
            else if (column.DataType.ColumnType == ColumnType.BOOLEAN)
            {
                column.AddBool(val != 0);
            }
            else
            {
                column.AddDecimal(Math.Round((decimal)val, GetScale(column)));
            }
        }

        /// <summary>
        /// Resolves each key column name against table t; a missing name throws just as in
        /// ToRelationColumn.
        /// </summary>
        private static SeederTableRelationColumn[] ToRelationColumns(
            Model.Table t,
            IEnumerable<QualifiedName> columns) =>
                [.. columns.Select(c => ToRelationColumn(t, c.Name))];
        /// <summary>
        /// Finds the column with EqualsSimple and returns its own spelling and type; a missing
        /// column, or a table whose Columns is null, throws InvalidOperationException naming the
        /// column and the table.
        /// </summary>
        private static SeederTableRelationColumn ToRelationColumn(
            Model.Table t,
            string c)
        {
            var column = t.Columns
                ?.FirstOrDefault(
                    x =>x.Name.EqualsSimple(c))
                    ?? throw new InvalidOperationException(
                        $"{StringResolver.GetString(1332250033)}{c}{StringResolver.GetString(1332251207)}{t.Name}");

            return new SeederTableRelationColumn(
                column.Name,
                column.DataType);
        }

        /// <summary>
        /// Called once per table after the row count is fixed and before any value is added; every
        /// column, keys included, is prepared for t.Count values of its type.
        /// </summary>
        private static void AllocateColumns(SeederTable t)
        {
            var n = t.Count;

            foreach (var col in t.Columns)
            {
                col.AllocateForType(col.DataType.ColumnType, n);
            }
        }

        // Resolves the effective scale for a column, defaulting to 0 when unset
        // (DataType.Scale defaults to -1, which would throw in decimal.Round).
        private static int GetScale(SeederTableColumn column)
            => Math.Clamp(column.DataType.Scale > -1 ? column.DataType.Scale : 0, 0, 15);

        private static string GenerateSemanticKeyValue(SemanticKind semanticKind, int rowNumber, int maxStringLength)
        {
            var rowSuffix = rowNumber.ToString(CultureInfo.InvariantCulture) + StringResolver.GetString(1332270753);
            if (maxStringLength <= rowSuffix.Length)
            {
                return rowSuffix.Length > maxStringLength ? rowSuffix[..maxStringLength] : rowSuffix;
            }

            var generatedValue = SemanticGenerator.GenerateOne(semanticKind);
            var atIndex = generatedValue.IndexOf('@');
            // atIndex > 0 requires an '@' after the first character; a value without one, or
            // starting with it, is kept whole as the prefix.
            var prefix = atIndex > 0 ? generatedValue[..atIndex] : generatedValue;
            var suffix = atIndex > 0 ? generatedValue[atIndex..] : string.Empty;
            var semanticValue = rowSuffix + prefix + suffix;
            if (semanticValue.Length <= maxStringLength)
            {
                return semanticValue;
            }

            var remaining = maxStringLength - rowSuffix.Length;
            if (suffix.Length >= remaining)
            {
                return (rowSuffix + suffix)[..maxStringLength];
            }

            return rowSuffix + prefix[..Math.Min(prefix.Length, remaining - suffix.Length)] + suffix;
        }

        /// <summary>
        /// Moves an exclusive minimum to the next value at the column scale: Min 0 exclusive gives
        /// 1 at scale 0 and 0.01 at scale 2; no minimum gives null.
        /// </summary>
        private static double? GetLowerBound(TableColumnConstraint constraint, int scale)
        {
            return constraint.MinNumeric is { } lowerBound
                ? constraint.MinInclusive ? lowerBound : lowerBound + GetStep(scale)
                : null;
        }

        /// <summary>
        /// Mirror of GetLowerBound: Max 100 exclusive gives 99 at scale 0 and 99.99 at scale 2; no
        /// maximum gives null.
        /// </summary>
        private static double? GetUpperBound(TableColumnConstraint constraint, int scale)
        {
            return constraint.MaxNumeric is { } upperBound
                ? constraint.MaxInclusive ? upperBound : upperBound - GetStep(scale)
                : null;
        }

        private static double GetStep(int scale)
        {
            return scale > 0 ? Math.Pow(10, -scale) : 1;
        }

        /// <summary>
        /// Exclusive date bounds move by a whole day regardless of time of day: an exclusive
        /// MinDate becomes the following day, and GetMaxDate turns an exclusive MaxDate into the
        /// day before.
        /// </summary>
        private static DateTime? GetMinDate(TableColumnConstraint constraint)
        {
            return constraint.MinDate is { } lowerBound
                ? constraint.MinDateInclusive ? lowerBound : lowerBound.AddDays(1)
                : null;
        }

        private static DateTime? GetMaxDate(TableColumnConstraint constraint)
        {
            return constraint.MaxDate is { } upperBound
                ? constraint.MaxDateInclusive ? upperBound : upperBound.AddDays(-1)
                : null;
        }

        /// <summary>
        /// These converters pass a value of the expected type straight through and use Convert for
        /// anything else, so numeric text also converts, an unconvertible value throws, and null
        /// becomes the type's Convert default such as 0 or false.
        /// </summary>
        private static int ToInt32(object? value) => value switch
        {
            int v => v,
            _ => Convert.ToInt32(value)
        };

        private static long ToInt64(object? value) => value switch
        {
            long v => v,
            _ => Convert.ToInt64(value)
        };

        private static double ToDouble(object? value) => value switch
        {
            double v => v,
            _ => Convert.ToDouble(value)
        };

        private static decimal ToDecimal(object? value) => value switch
        {
            decimal v => v,
            _ => Convert.ToDecimal(value)
        };

        private static bool ToBoolean(object? value) => value switch
        {
            bool v => v,
            _ => Convert.ToBoolean(value)
        };

        /// <summary>
        /// A GUID that arrives as another object is parsed from its text form; text that is not a
        /// GUID throws FormatException.
        /// </summary>
        private static Guid ToGuid(object? value) => value switch
        {
            Guid v => v,
            _ => Guid.Parse(value!.ToString()!)
        };

        private static DateTime ToDateTime(object? value) => value switch
        {
            DateTime v => v,
            _ => Convert.ToDateTime(value)
        };

        /// <summary>
        /// null passes through as null; any other object uses its own ToString.
        /// </summary>
        private static string? ToStringValue(object? value) => value switch
        {
            string v => v,
            null => null,
            _ => value.ToString()
        };

        /// <summary>
        /// Anything other than a byte array becomes null, with no conversion attempted.
        /// </summary>
        private static byte[]? ToBytes(object? value) => value as byte[];

        /// <summary>
        /// Records XML schema collections bound to tables, only for SQL Server sources; other
        /// engines return at once. A resolved script is run, and each row whose four fields read
        /// into name, ns, schema and table are all non-empty is kept. The reader is disposed in
        /// finally, also when reading throws.
        /// </summary>
        private async Task ReadXmlCollectionsAsync()
        {
            IDataReader? reader = null;
            try
            {
                var db = _sourceDb!;

                if (db.Engine.Type != EngineType.SQLServer)
                {
                    return;
                }
                // The call returns a wrapper whose Value holds the reader; a null reader ends the
                // read with nothing recorded.
                var xmls = await db.ExecuteScriptReaderSafe(StringResolver.GetString(1332250617));

                reader = xmls.Value;

                if (reader == null)
                {
                    return;
                }


                while (reader.Read())
                {
                    var name = reader[StringResolver.GetString(1332249999)]?.ToString();
                    var ns = reader[StringResolver.GetString(1332250012)]?.ToString();
                    var schema = reader[StringResolver.GetString(1332250029)]?.ToString();
                    var table = reader[StringResolver.GetString(1332250045)]?.ToString();

                    if (!name.IsNullOrEmpty() && !ns.IsNullOrEmpty() && !schema.IsNullOrEmpty() && !table.IsNullOrEmpty())
                    {
                        // QualifiedName takes the table name first and the schema second.
                        _xmlCollections.Add(new SeederXmlCollection(
                            new QualifiedName(table, schema),
                            ns,
                            name));
                    }
                }
            }
            finally
            {
                if (reader != null)
                {
                    reader.Dispose();
                }
            }
        }

        /// <summary>
        /// Adds column names to the table's set, creating it case-insensitive on first use, so the
        /// same name in another case is kept once. BuildConstraintLookups uses it for every key
        /// kind.
        /// </summary>
        internal static void AddKeyColumns(
            Dictionary<QualifiedName, HashSet<string>> map,
            QualifiedName key,
            IEnumerable<string> columns)
        {
            if (!map.TryGetValue(key, out var existing))
            {
                map[key] = existing = new HashSet<string>(
                    StringComparer.OrdinalIgnoreCase);
            }

            foreach (var column in columns)
            {
                existing.Add(column);
            }
        }

        /// <summary>
        /// Per-table worker for the parallel second foreign-key pass: rebuilds the name index and
        /// the foreign-key maps for the table, then tops up its short foreign-key columns exactly
        /// as the first pass does.
        /// </summary>
        private void FillTableForeignKeys(SeederTable ti)
        {
            var colMap = ti.Columns.ToDictionary(
                i => i.Name,
                StringComparer.OrdinalIgnoreCase);
            var (fkColMap, fkParentMap) = MapForeignKeys(ti);
            FillForeignKeyColumns(
                fkColMap,
                fkParentMap,
                ti,
                colMap);
        }
    }
}
