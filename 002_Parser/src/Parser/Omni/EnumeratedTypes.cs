/*
 * Declares only enumerations, with no methods, fields or shared state; each enum lists mutually
 * exclusive alternatives, and a field of that enum holds exactly one of them. Every member takes
 * its implicit integer from its position, counting from zero, so default(T), which is what an
 * unassigned field or a fresh array slot holds, is whichever member is listed first. In most enums
 * that first member is Invalid, but several list it last or have none, and those are noted where
 * they occur. No enum carries the Flags attribute, so combining members with bitwise OR yields
 * unrelated members rather than sets. Many names recur across enums at different positions, so
 * converting between enums must go by name, not by number.
 */
namespace Parser.Omni
{
    /// <summary>
    /// Values run from Invalid at 0 to Keep at 15 in listed order. Inserting a member anywhere but
    /// the end shifts every later integer, so Keep would become 16. Each option and its negation,
    /// such as Minvalue (3) and NoMinvalue (5), are separate members, so one value can record only
    /// one of them.
    /// </summary>
    public enum CreateSequenceType
    {
        Invalid,
        Temporary,
        As,
        Minvalue,
        Maxvalue,
        NoMinvalue,
        NoMaxvalue,
        Increment,
        Start,
        Cache,
        Cycle,
        NoCycle,
        OwnedBy,
        NoCache,
        NoKeep,
        Keep,
    }
    public enum CreateTableItemType
    {
        Invalid,
        Column,
        Index,
        Like,
        TableConstraint,
    }
    /// <summary>
    /// Invalid is listed last, at 12, so default(CreateTableSpecParameter) is WithStorageParameters
    /// at 0. An unassigned field therefore reads as a real WITH storage-parameters choice, and only
    /// an explicit assignment of Invalid marks "not set".
    /// </summary>
    public enum CreateTableSpecParameter
    {
        WithStorageParameters,
        WithOids,
        WithoutOids,
        Tablespace,
        Inherits,
        PartitionByRange,
        PartitionByList,
        PartitionByHash,
        OnCommitDeleteRows,
        OnCommitPreserveRows,
        OnCommitDrop,
        Using,
        Invalid,
    }
    public enum CreateTableType
    {
        Invalid,
        WithoutTypeOrPartition,
        OfType,
        PartitionOf,
        PartitionBy,
        Standard,
        Select,
        Like,
    }
    /// <summary>
    /// There is no Invalid member, so an unassigned value reads as None (0). WithoutLogin is 2.
    /// </summary>
    public enum CreateUserType
    {
        None, // PostgreSQL does not have a user type
        ForLogin, // PostgreSQL does not have a user type
        WithoutLogin,
    }
    public enum CrossOuterApplyType
    {
        Invalid,
        Cross,
        Outer,
    }
    /// <summary>
    /// IsOpen is 1 here but 4 in ImplicitCursorAttributeType, because that enum adds BulkExceptions
    /// and BulkRowCount and sorts its members alphabetically. Map between the two by name; a
    /// numeric cast from IsOpen here lands on NotFound there.
    /// </summary>
    public enum CursorAttribute
    {
        Invalid,
        IsOpen,
        Found,
        NotFound,
        RowCount,
    }
    public enum CursorForLoopInType
    {
        Invalid,
        Cursor,
        Select,
    }
    public enum DataOrPseudoTypeType
    {
        Invalid,
        DataType,
        PseudoType,
    }
    public enum DataTypeKind
    {
        Invalid,
        Composite,
        Primitive,
    }
    /// <summary>
    /// Alphabetical after Invalid, from Clone (1) to Unplug (10). A new event inserted in
    /// alphabetical order renumbers every member after it.
    /// </summary>
    public enum DatabaseEventType
    {
        Invalid,
        Clone,
        DbRoleChange,
        Logoff,
        Logon,
        Servererror, // Only on after servererror
        SetContainer,
        Shutdown,
        Startup,
        Suspend,
        Unplug,
    }
    /// <summary>
    /// Each three-letter name spells the order of the day, month and year fields, so Mdy means
    /// month first, then day, then year. All six orderings are present, from Dmy (1) to Ymd (6).
    /// </summary>
    public enum DateFormatType
    {
        Invalid,
        Dmy,
        Dym,
        Mdy,
        Myd,
        Ydm,
        Ymd,
    }
    /// <summary>
    /// None is 2 and is distinct from Invalid at 0, so an explicit "no time zone" and an unassigned
    /// field can be told apart.
    /// </summary>
    public enum DateTimeZone
    {
        Invalid,
        LocalTimeZone,
        None, // PostgreSQL does not have a timezone
        TimeZone,
    }
    public enum DbccOption
    {
        Invalid,
        NoInfoMsgs,
    }
    /// <summary>
    /// Ddl (7) sits among the specific verbs as its own member. An equality test for a single verb
    /// such as Create (6) does not match a value of Ddl.
    /// </summary>
    public enum DdlEventType
    {
        Invalid,
        Alter,
        Analyze, // Only on DROP STATISTICS
        AssociateStatistics,
        Audit,
        Comment,
        Create,
        Ddl,
        DisassociateStatistics,
        Drop,
        Grant,
        Noaudit,
        Rename,
        Revoke,
        Truncate,
    }
    /// <summary>
    /// Low, Normal and High take 1 to 3. Expression (4) marks a priority given by an expression
    /// rather than a keyword.
    /// </summary>
    public enum DeadlockPriorityType
    {
        Invalid,
        Low,
        Normal,
        High,
        Expression,
    }
    /// <summary>
    /// None is 1, not 0, so an unassigned field reads as Invalid and not as None.
    /// </summary>
    public enum DefaultType
    {
        Invalid,
        None, // PostgreSQL does not have a default user
        User,
        Date, // PostgreSQL does not have a date/time default
        Time, // PostgreSQL does not have a date/time default
        Expression, // PostgreSQL does not have a sysdate
    }
    /// <summary>
    /// NotDeferrable is 1 and Deferrable is 2, the same positions that Initially gives to Immediate
    /// and Deferred.
    /// </summary>
    public enum DeferrabilityType
    {
        Invalid,
        NotDeferrable,
        Deferrable,
    }
    public enum DerivedTableType
    {
        Invalid,
        Subquery,
        Values,
        Merge,
        Update,
        Insert,
        Delete,
    }
    /// <summary>
    /// Unique (3) and Distinct (2) are separate members, so the keyword written in the source is
    /// kept rather than folded into one value.
    /// </summary>
    public enum DistinctionType
    {
        Invalid,
        All,
        Distinct,
        Unique,
    }
    public enum DistributionType
    {
        Invalid,
        Hash,
        RoundRobin,
        Replicate,
        Random,
    }
    /// <summary>
    /// Same members and numbers as InsteadOfOperationType (Delete 1, Insert 2, Update 3), so a
    /// numeric cast between the two keeps its meaning. Adding a member to only one of them breaks
    /// that alignment.
    /// </summary>
    public enum DmlEventClauseItemType
    {
        Invalid,
        Delete,
        Insert,
        Update,
    }
    public enum DropWhat
    {
        Invalid,
        Database, // Not an overriden statement, but a drop of a particular database object
        Table,
        Procedure,
        Function,
        View,
        Trigger,
        Index,
        Role,
        Synonym, // FlexQuery drop synonym
        User, // Snowflake drop user statement
        PartitionFunction, // Munged together from Partition Function and Partition Scheme
    }
    public enum ElementSpecItemType
    {
        Invalid,
        Constructor,
        DeprecatePragma,
        MapOrder,
        SubProgram,
    }
    /// <summary>
    /// Mostly alphabetical, but TimezoneAbbr (25) and TimezoneRegion (26) come after Year (24)
    /// rather than beside Timezone (20), so numeric order is not name order. Singular and plural
    /// forms such as Millisecond (14) and Milliseconds (15) are separate members, which keeps the
    /// spelling used in the source.
    /// </summary>
    public enum ExtractFunctionType
    {
        Invalid,
        Century,
        Day,
        Decade, // Posgresql
        Dow, // Posgresql
        Doy, // Posgresql
        Epoch, // Posgresql
        Hour,
        Isodow, // Posgresql
        Isoyear, // Posgresql
        Julian, // Netezza
        Microsecond, // Posgresql
        Microseconds, // Posgresql
        Millennium, // Posgresql
        Millisecond,
        Milliseconds, // Posgresql
        Minute,
        Month,
        Quarter, // Netezza
        Second,
        Timezone, // Posgresql
        TimezoneHour, // Posgresql
        TimezoneMinute, // Posgresql
        Week,
        Year,
        TimezoneAbbr, // Posgresql
        TimezoneRegion, // Posgresql
    }
    /// <summary>
    /// No Invalid member, so an unassigned fetch reads as Unspecified (0). Absolute (5) and
    /// Relative (6) are the SQL FETCH modes that take a row number.
    /// </summary>
    public enum FetchMode
    {
        Unspecified,
        Next,
        Prior,
        First,
        Last,
        Absolute,
        Relative,
    }
    /// <summary>
    /// Default (1) is a real choice distinct from Invalid (0), so an explicit DEFAULT differs from
    /// an unassigned field.
    /// </summary>
    public enum FlashCacheType
    {
        Invalid,
        Default,
        Keep, // Use the KEEP flash cache
        None, // Don't use the flash cache
    }
    /// <summary>
    /// No Invalid member, so an unassigned value reads as None (0).
    /// </summary>
    public enum ForClauseElementsModifierType
    {
        None,
        XsInil,
        Absent,
    }
    public enum ForClauseJsonType
    {
        Invalid,
        Auto,
        Path,
    }
    public enum ForClauseType
    {
        Invalid,
        Browse,
        Xml,
        Json,
    }
    /// <summary>
    /// Auto and Path take positions 1 and 2, as they do in ForClauseJsonType, so those two convert
    /// by number. Explicit (3) and Raw (4) have no JSON counterpart.
    /// </summary>
    public enum ForClauseXmlType
    {
        Invalid,
        Auto,
        Path,
        Explicit,
        Raw,
    }
    public enum ForXmlDirective
    {
        Invalid,
        Base64,
        Type,
        Root,
        XmlData, // No XML Schema
        XmlSchema, // Can produce target namespace as well > "TARGETNAMESPACE" '(' string_literal ')'
        Elements,
    }
    /// <summary>
    /// Positions 1 to 3 match FrameStartType exactly, but position 4 is UnboundedFollowing here and
    /// UnboundedPreceding there. A numeric cast from a start bound to an end bound therefore turns
    /// UnboundedPreceding into UnboundedFollowing.
    /// </summary>
    public enum FrameEndType
    {
        Invalid,
        CurrentRow,
        OffsetFollowing,
        OffsetPreceding,
        UnboundedFollowing,
    }
    public enum FrameStartType
    {
        Invalid,
        CurrentRow,
        OffsetFollowing,
        OffsetPreceding,
        UnboundedPreceding,
    }
    public enum FreeTextFunctionParameterType
    {
        Invalid,
        ColumnList,
        SingleColumn,
        Star,
    }
    public enum FromClauseItemType
    {
        Invalid,
        TableReference,
        InlineAnalyticView,
    }
    public enum FullTextSearchFunctionType
    {
        Invalid,
        FreeTextTable,
        ContainsTable,
    }
    public enum FunctionClauseType
    {
        Invalid,
        AccessibleBy, // Oracle PL/SQL Function Clause
        Aggregate, // Oracle PL/SQL Function Clause
        DefaultCollation, // Oracle PL/SQL Function Clause
        Deterministic, // Oracle PL/SQL Function Clause
        InvokerRights, // Oracle PL/SQL Function Clause
        ParallelEnable, // Oracle PL/SQL Function Clause
        Pipelined, // Oracle PL/SQL Function Clause
        ResultCache, // Oracle PL/SQL Function Clause
        ShardEnable, // Oracle PL/SQL Function Clause
        SqlMacro, // Oracle PL/SQL Function Clause
    }
    /// <summary>
    /// Despite its name, this enum has no Flags attribute and its values are consecutive, so OR-ing
    /// members is meaningless: Deterministic (1) | ParallelEnable (2) gives 3, which is Pipelined.
    /// Recording several of these flags takes one value per flag. The same names sit at other
    /// positions in FunctionClauseType, where Deterministic is 4, so map between the two by name.
    /// </summary>
    public enum FunctionDeclarationFlagType
    {
        Invalid,
        Deterministic,
        ParallelEnable,
        Pipelined,
        ResultCache,
    }
    /// <summary>
    /// No Invalid member, so an unassigned field reads as Standard (0) and cannot be told apart
    /// from a plain function.
    /// </summary>
    public enum FunctionType
    {
        Standard,
        Table,
        Scalar, // UDF for Netezza
        Aggregate, // UDAF for Netezza
        InlineTable, // Support for TSql and external DBMS
        TableValued, // Support for TSql and external DBMS
        AssemblyScalar, // Snowflake CSharp language
        AssemblyTableValued, // Snowflake CSharp language
    }
    /// <summary>
    /// Three members begin with Always, but they are not contiguous: ByDefault (3) sits between
    /// AlwaysAsGenerationExpression (2) and Always (4), so no numeric range test selects exactly
    /// the Always forms.
    /// </summary>
    public enum GeneratedType
    {
        Invalid,
        AlwaysAsSequence,
        AlwaysAsGenerationExpression,
        ByDefault,
        Always,
    }
    /// <summary>
    /// Alphabetical after Invalid, from Cube (1) to SingleExpression (5).
    /// </summary>
    public enum GroupByClauseItemType
    {
        Invalid,
        Cube,
        GroupingSets,
        Parenthesized,
        Rollup,
        SingleExpression,
    }
    public enum ImplicitCursorAttributeType
    {
        Invalid,
        BulkExceptions,
        BulkRowCount,
        Found,
        IsOpen,
        NotFound,
        RowCount,
    }
    public enum InPredicateType
    {
        Invalid,
        Query, // IN (query) set
        Expressions, // IN (expression_list)
    }
    /// <summary>
    /// Opposite keywords are separate members, for example Visible (16) and Invisible (7), Sort
    /// (14) and Nosort (11), IndexingFull (5) and IndexingPartial (6). Each value therefore records
    /// one keyword, not a true or false setting.
    /// </summary>
    public enum IndexAttributeItemType
    {
        Invalid,
        ComputeStatistics,
        DisableShouldNotBeHere,
        EnableShouldNotBeHere,
        IndexCompression,
        IndexingFull,
        IndexingPartial,
        Invisible,
        LoggingClause,
        Nosort,
        Online,
        ParallelClause,
        PhysicalAttributesClause,
        Reverse,
        Sort,
        TableSpace,
        Visible,
    }
    public enum IndexByType
    {
        Invalid,
        BinaryInteger,
        DataType,
        Long,
        PlsInteger,
        SimpleInteger,
        Varchar2,
    }
    /// <summary>
    /// No Invalid member, so an unassigned value reads as None (0). The methods follow in the order
    /// Gin, Gist, BTree, Hash, taking 1 to 4.
    /// </summary>
    public enum IndexMethod
    {
        None, // Not a PostgreSQL method
        Gin,
        Gist,
        BTree,
        Hash,
    }
    /// <summary>
    /// MaxDop is 11 here and 17 in QueryHintType, so the shared name does not mean a shared number.
    /// </summary>
    public enum IndexOptionType
    {
        Invalid,
        PadIndex,
        FillFactor,
        IgnoreDupKey,
        StatisticsNoRecompute,
        StatisticsIncremental,
        AllowRowLocks,
        AllowPageLocks,
        SortInTempDB,
        DropExisting,
        Online,
        MaxDop,
    }
    public enum IndexOrgTableClauseItemType
    {
        Invalid,
        IndexCompression,
        MappingTable,
        PctThreshold,
    }
    /// <summary>
    /// Invalid is listed last, at 3, so an unassigned value reads as With (0).
    /// </summary>
    public enum IndexParameterType
    {
        With,
        Include,
        UsingIndexTablespace,
        Invalid,
    }
    public enum IndexStorageParameterType
    {
        Invalid,
        FillFactor,  // 10-100 percent; default 90 for btree; not supported for all others; loosely packed for updates later
        VacuumCleanupIndexScaleFactor, // btree last vacuum or cleanup operations
        Buffering, // gist only; on, off, auto
        FastUpdate, // like memtables for flushing to structure on an interval
        GinPendingListLimit, // 64 kB to 2147483647
        PagesPerRange,
        AutoSummarize,
    }
    /// <summary>
    /// Unknown (0), not Invalid, is the unassigned value. PrimaryNonUnique (9) is its own member
    /// rather than Primary (8) combined with a flag.
    /// </summary>
    public enum IndexType
    {
        Unknown,
        Standard,
        Unique,
        NonClusteredColumnstore,
        ClusteredColumnstore,
        Spatial,
        Xml,
        FullText,
        Primary,
        PrimaryNonUnique,
        Bitmap,
        MultiValue,
    }
    /// <summary>
    /// Each keyword and its NOT form are separate members, such as Final (1) and NotFinal (3), so a
    /// single value records a single keyword.
    /// </summary>
    public enum InheritanceClauseItem
    {
        Invalid,
        Final,
        Instantiable,
        NotFinal,
        NotInstantiable,
        NotOverriding,
        Overriding,
    }
    /// <summary>
    /// Immediate (1) and Deferred (2) line up by number with NotDeferrable and Deferrable in
    /// DeferrabilityType. The names differ, though, so the alignment is positional only.
    /// </summary>
    public enum Initially
    {
        Invalid,
        Immediate,
        Deferred,
    }
    public enum InlineConstraintType
    {
        Invalid,
        Check,
        Nullability,
        PrimaryKey,
        References,
        Unique,
    }
    public enum InsertType
    {
        Invalid,
        Values,
        Query,
        DefaultValues,
        Execute, // Not a Postgres only exec, but a real sql_statement via Exec like a Go
        MultiTable,
        Set,
    }
    public enum InsteadOfOperationType
    {
        Invalid,
        Delete,
        Insert,
        Update,
    }
    public enum IntervalRangeType
    {
        Invalid,
        DayToSecond,
        Full, // All possible columns are included as part of the range, "FULL" is implicitly set
        YearToMonth,
    }
    /// <summary>
    /// Single fields run from Year (1) to Second (6), largest unit first, then the ranges from
    /// YearToMonth (7) to MinuteToSecond (12). None (0) is both "no restriction" and the unassigned
    /// value.
    /// </summary>
    public enum IntervalRestrictionType
    {
        None,
        Year,
        Month,
        Day,
        Hour,
        Minute,
        Second,
        YearToMonth, // `json_value_column` RETURNING VARCHAR2(100) DEFAULT INTERVAL '100-0' YEAR TO MONTH ON EMPTY
        DayToHour,
        DayToMinute,
        DayToSecond,
        HourToMinute,
        HourToSecond,
        MinuteToSecond, // `json_value_column` RETURNING VARCHAR2(100) DEFAULT INTERVAL '20:30' MINUTE TO SECOND ON ERROR
    }
    /// <summary>
    /// Alphabetical, so Day is 1 here but 3 in IntervalRestrictionType, and Year is 6 here but 1
    /// there. Convert between the two by name.
    /// </summary>
    public enum IntervalType
    {
        Invalid,
        Day,
        Hour,
        Minute,
        Month,
        Second,
        Year,
    }
    public enum IterationSequenceType
    {
        Invalid,
        Range,
        SingleExpression,
        Statement,
        IndicesOfControl,
    }
    public enum JoinSpecificationType
    {
        Invalid,
        Condition,
        NamedColumnsJoin,
    }
    public enum JoinedTableType
    {
        Invalid,
        CrossJoin,
        QualifiedJoin,
        NaturalJoin,
        CrossOuterApply, // There are some things that are CROSS APPLY that are not subqueries, original design logic should have done a boolean for Apply
    }
    public enum JsonActionType
    {
        Invalid,
        Default,
        Empty,
        EmptyArray,
        EmptyObject,
        Error,
        Null,
    }
    public enum JsonColumnDefinitionType
    {
        Invalid,
        Exists,
        ForOrdinality,
        NestedPath,
        Standard,
    }
    public enum JsonDirectiveType
    {
        Invalid,
        Root,
        IncludeNullValues,
        WithoutArrayWrapper,
    }
    public enum JsonOnNullType
    {
        Invalid,
        AbsentOnNull,
        NullOnNull,
    }
    public enum JsonQueryActionScope
    {
        Invalid,
        OnEmpty,
        OnError,
        OnMismatch,
    }
    /// <summary>
    /// Same members in the same order as JsonActionType, from Default (1) to Null (6), so a numeric
    /// cast between them keeps its meaning as long as both stay in step.
    /// </summary>
    public enum JsonQueryActionType
    {
        Invalid,
        Default,
        Empty,
        EmptyArray,
        EmptyObject,
        Error,
        Null,
    }
    public enum JsonQueryWrapperClauseType
    {
        Invalid,
        WithArrayWrapper,
        WithConditionalArrayWrapper,
        WithConditionalWrapper,
        WithoutArrayWrapper,
        WithoutWrapper,
        WithUnconditionalArrayWrapper,
        WithUnconditionalWrapper,
        WithWrapper,
    }
    /// <summary>
    /// Same eight members in the same order as JsonQueryWrapperClauseType, from WithArrayWrapper
    /// (1) to WithWrapper (8). A numeric cast between them keeps its meaning, and a member added to
    /// only one of them breaks that.
    /// </summary>
    public enum JsonQueryWrapperType
    {
        Invalid,
        WithArrayWrapper,
        WithConditionalArrayWrapper,
        WithConditionalWrapper,
        WithoutArrayWrapper,
        WithoutWrapper,
        WithUnconditionalArrayWrapper,
        WithUnconditionalWrapper,
        WithWrapper,
    }
    public enum JsonReturningType
    {
        Invalid,
        Blob,
        Clob,
        Json,
        Varchar2,
    }
    /// <summary>
    /// OnEmpty (1) and OnError (2) match JsonValueActionScope and JsonQueryActionScope by number.
    /// Those two also have OnMismatch (3), which has no counterpart here.
    /// </summary>
    public enum JsonTableActionScope
    {
        Invalid,
        OnEmpty,
        OnError,
    }
    /// <summary>
    /// Error is 1 and Null is 2 here, but 2 and 4 in JsonValueActionType, where Default and Ignore
    /// sort in between. Map between them by name.
    /// </summary>
    public enum JsonTableActionType
    {
        Invalid,
        Error,
        Null,
    }
    public enum JsonValueActionScope
    {
        Invalid,
        OnEmpty,
        OnError,
        OnMismatch,
    }
    public enum JsonValueActionType
    {
        Invalid,
        Default,
        Error,
        Ignore,
        Null,
    }
    public enum KeepType
    {
        Invalid,
        First,
        Last,
    }
    /// <summary>
    /// No Invalid member, so an unassigned value reads as None (0).
    /// </summary>
    public enum KeyClusteredType
    {
        None,
        Clustered,
        NonClustered,
    }
    /// <summary>
    /// Invalid is last, at 9, so an unassigned option reads as Comments (0). All (8) is a single
    /// member rather than a combination of the others, so a check for a specific option such as
    /// Indexes (5) has to treat All as matching too.
    /// </summary>
    public enum LikeOption
    {
        Comments,
        Constraints,
        Defaults,
        Generated,
        Identity,
        Indexes,
        Statistics,
        Storage,
        All, // This is the case of INCLUDING ALL, which is actually more than its own thing and is actually everything
        Invalid,
    }
    /// <summary>
    /// Invalid is last, at 2, so an unassigned value reads as Including (0), exactly like an
    /// explicit INCLUDING.
    /// </summary>
    public enum LikeType
    {
        Including,
        Excluding,
        Invalid,
    }
    public enum LiteralItemType
    {
        Invalid,
        Expression,
        MinValue,
        MaxValue,
    }
    public enum LobCompressionClauseType
    {
        Invalid,
        CompressHigh,
        CompressLow,
        CompressMedium,
        NoCompress,
    }
    public enum LobDeduplicateClauseType
    {
        Invalid,
        Deduplicate,
        KeepDuplicates,
    }
    public enum LobParametersItemType
    {
        Invalid,
        Cache,
        CacheReads,
        Chunk,
        Compression,
        Decrypt,
        Deduplicate,
        DisableStorageInRow,
        EnableStorageInRow,
        Encrypt,
        FreePools,
        NoCache,
        PctVersion,
        Retention,
        Storage,
        TableSpace,
    }
    public enum LobPartitioningStorageFileType
    {
        Invalid,
        Basic,
        Secure,
    }
    /// <summary>
    /// None (4) and NotDefined (5) are distinct from each other and from Invalid (0), which gives
    /// three separate "no value" states.
    /// </summary>
    public enum LobRetentionClauseType
    {
        Invalid,
        Auto,
        Max,
        Min,
        None,
        NotDefined,
    }
    public enum LobStorageClauseItemType
    {
        Invalid,
        Basic,
        LobStorageParameters,
        Secure,
    }
    public enum LobStorageParametersItemType
    {
        Invalid,
        LobParameters,
        StorageClause,
        Tablespace,
    }
    /// <summary>
    /// Default (1) is an explicit choice, separate from the unassigned Invalid (0).
    /// </summary>
    public enum LocalityType
    {
        Invalid,
        Default,
        Global,
        Local,
    }
    public enum LoggingClauseType
    {
        Invalid,
        FilesystemLikeLogging,
        Logging,
        NoLogging,
    }
    public enum MapOrderFunctionType
    {
        Invalid,
        Map,
        Order,
    }
    /// <summary>
    /// The unassigned value is Invalid (0), not Simple (3), so a missing MATCH clause has to be
    /// mapped to Simple explicitly wherever the SQL default is meant.
    /// </summary>
    public enum MatchType
    {
        Invalid,
        Full,
        Partial,
        Simple,
    }
    public enum MaterializedLogWithClauseItemType
    {
        Invalid,
        CommitScn,
        ObjectId,
        PrimaryKey,
        RowId,
        Sequence,
    }
    public enum MaterializedViewPropsItemType
    {
        Invalid,
        Build,
        Cache,
        ColumnProperties,
        NoCache,
        Parallel,
        TablePartitioningClauses,
    }
    public enum MergeMatchType
    {
        Invalid,
        Matched,
        NotMatchedBySource,
        NotMatchedByTarget,
    }
    public enum MergeMatchedType
    {
        Invalid,
        Set,
        Delete,
    }
    public enum MergeNotMatchedType
    {
        Invalid,
        Values,
        DefaultValues,
    }
    public enum Modify
    {
        Invalid,
        Read_only,
        Shareable,
        Read_write,
    }
    public enum MultisetOperationType
    {
        Invalid,
        Except,
        Intersect,
        Union,
    }
    /// <summary>
    /// Unspecified (1) is distinct from the unassigned Invalid (0), so an explicit absence of FIRST
    /// or LAST can be recorded.
    /// </summary>
    public enum NthValueFromType
    {
        Invalid,
        Unspecified,
        First,
        Last,
    }
    public enum NullHandlingType
    {
        Invalid,
        IgnoreNulls,
        RespectNulls,
    }
    /// <summary>
    /// Unspecified is last, at 3, and is separate from the unassigned Invalid (0).
    /// </summary>
    public enum NullInclusionType
    {
        Invalid,
        Exclude,
        Include,
        Unspecified,
    }
    /// <summary>
    /// None (0), First (1) and Last (2) line up by number with Unspecified, NullsFirst and
    /// NullsLast in OrderByNullOrderType, so a numeric cast between them keeps its meaning.
    /// </summary>
    public enum NullsSortOrderOption
    {
        None,
        First,
        Last,
    }
    public enum OdbcExpressionType
    {
        Unknown,
        Function,
        Date,
        Time,
        TimeStamp,
    }
    /// <summary>
    /// Invalid is last, at 2, so an unassigned value reads as DoNothing (0).
    /// </summary>
    public enum OnConflictType
    {
        DoNothing,
        UpdateSet,
        Invalid,
    }
    public enum OnOffType
    {
        Invalid, // PostgreSQL default not set
        On, // PostgreSQL named boolean on/off 
        Off, // PostgreSQL named boolean on/off
    }
    /// <summary>
    /// Members are not grouped by arity or family. Prior (20) sits among binary operators, and the
    /// JSON operators span 29 to 34 and 46 to 48, so no numeric range picks out a class of
    /// operators. Overlap (35) and TextSearchAnd (45) are both written &amp;&amp;, so the token
    /// alone does not identify the member.
    /// </summary>
    public enum OperatorType
    {
        Invalid,
        Addition,
        Subtraction,
        Multiplication,
        Division,
        IntegerDivision,
        Equality,
        Inequality, // <>
        GreaterThan,
        LessThan,
        GreaterThanOrEqual,
        LessThanOrEqual,
        And,
        Or,
        BitwiseAnd, // &
        Modulo, // %
        BitwiseOr, // |
        BitwiseXor, // ^
        OldStyleLeftJoin, // T-SQL =*
        OldStyleRightJoin, // T-SQL *=
        Prior, // Unary for connect by
        Concatenation,
        Exponentiation, // **
        BitwiseShiftLeft, // <<
        BitwiseShiftRight, // >>
        NotGreaterThan, // !>
        NotLessThan, // !<
        NullSafeEquality,      // <=>
        VariantPath,
        JsonGetObjectFieldAsTextAtSpecifiedPath,    // #>>
        JsonGetObjectFieldAsText,                   // ->>
        JsonGetObjectFieldAtSpecifiedPath,          // #>
        JsonGetObjectField,                         // ->
        JsonbIsContainedBy,          // <@
        JsonbPathReturnAnyItem,      // @?
        Overlap,                     // &&
        StartsWith,                  // ^@
        TypeCasting,                 // ::
        TextSearchNegation,            // !!
        TextSearchMatch,
        RegexMatchesCaseInsensitive, // ~*
        DeleteAtTheSpecifiedPath,    // #-
        Distance,                    // <->
        RegexDoesNotMatchCaseInsensitive, // !~*
        RegexDoesNotMatchCaseSensitive,   // !~
        TextSearchAnd,         // &&
        JsonbExistAll,               // ?&
        JsonbExistAny,               // ?|
        JsonbExist,                  // ?
    }
    public enum OrderByNullOrderType
    {
        Unspecified,
        NullsFirst,
        NullsLast,
    }
    /// <summary>
    /// Check (1) and PrimaryKey (3) share their numbers with InlineConstraintType, but Unique is 4
    /// here and 5 there, so convert between the two by name.
    /// </summary>
    public enum OutOfLineConstraintType
    {
        Invalid,
        Check,
        ForeignKey,
        PrimaryKey,
        Unique,
    }
    /// <summary>
    /// Empty (3) is an explicit empty OVER clause, separate from the unassigned Invalid (0).
    /// </summary>
    public enum OverClauseType
    {
        Invalid,
        Analytic,
        Order,
        Empty,
        QueryPartition,
        QueryPartitionOrder,
        WindowName,
    }
    /// <summary>
    /// Invalid is last, at 2, so an unassigned value reads as System (0).
    /// </summary>
    public enum OverridingScopeType
    {
        System,
        User,
        Invalid,
    }
    public enum OwnerScopeType
    {
        Invalid,
        Specific,
        CurrentUser,
        SessionUser,
    }
    public enum Parallel
    {
        Invalid,
        Safe,
        Unsafe,
        Restricted,
    }
    public enum ParallelEnableType
    {
        Invalid,
        Any,
        Hash,
        Range,
        Value,
    }
    /// <summary>
    /// In (1) is an explicit mode; an unassigned field reads as Invalid, not In.
    /// </summary>
    public enum ParameterDeclarationType
    {
        Invalid,
        In,
        InOut,
        Out,
        Variadic,
    }
    public enum PartitionBoundSpecType
    {
        Invalid,
        In,
        FromTo,
        With,
    }
    /// <summary>
    /// None (2) is an explicit choice, separate from the unassigned Invalid (0).
    /// </summary>
    public enum PartitionBy
    {
        Invalid,
        Hash,
        None,
        Range,
    }
    public enum PercentileFunctionType
    {
        Invalid,
        PercentileCont,
        PercentileDisc,
    }
    /// <summary>
    /// Alphabetical after Invalid, from Alter (1) to ViewServerState (34), so inserting a
    /// permission in order renumbers every later member. Each value names one permission, and
    /// without Flags a grant of several permissions takes several values.
    /// </summary>
    public enum PermissionType
    {
        Invalid,
        Alter,
        AlterAnyApplicationRole,
        AlterAnyAssembly,
        AlterAnyAsymmetricKey,
        AlterAnyCertificate,
        AlterAnyContract,
        AlterAnyDatabase,
        AlterAnyEndpoint,
        AlterAnyEventNotification,
        AlterAnyFullTextCatalog,
        AlterAnyLogin,
        AlterAnyMessageType,
        AlterAnyRemoteServiceBinding,
        AlterAnyRole,
        AlterAnyRoute,
        AlterAnySchema,
        AlterAnyService,
        AlterAnySymmetricKey,
        AlterAnyUser,
        AlterTrace,
        AuthenticateServer,
        Control,
        ControlServer,
        CreateAnyDatabase,
        CreateDDLEventNotification,
        Delete,
        Execute,
        Insert,
        References,
        Select,
        Update,
        ViewAnyDefinition,
        ViewDefinition,
        ViewServerState,
    }
    public enum PhysicalAttributeItemType
    {
        Invalid,
        IniTrans,
        MaxTrans,
        PctFree,
        PctUsed,
        Storage,
    }
    public enum PhysicalPropertiesItemType
    {
        Invalid,
        Cluster,
        ExternalPartitionAttributes,
        OrganizationExternal,
        OrganizationHeap,
        OrganizationIndex,
        SegmentAttributes,
    }
    public enum PivotInType
    {
        Invalid,
        AnyList,
        Expressions, // Specific values, like ("white", "grey")
        SubQuery, // Can have one cell for ALL subquery row results
    }
    public enum PragmaType
    {
        Invalid,
        AutonomousTransaction,
        ExceptionInit,
        SeriallyReusable,
    }
    public enum PrivilegesType
    {
        Invalid,
        AllPrivileges,
        SpecificPrivileges,
    }
    public enum ProcedureOptionType
    {
        Invalid,
        ExecuteAs,
        Encryption,
        Recompile,
        SchemaBinding,
        NativeCompilation,
    }
    /// <summary>
    /// No Invalid member and All comes first, so an unassigned value reads as All (0). All is a
    /// plain member, not the union of the others, because the values are consecutive and there is
    /// no Flags attribute.
    /// </summary>
    public enum ProfileType
    {
        All,
        BlockIo,
        ContextSwitcher,
        Cpu,
        Ipc,
        Memory,
        PageFaults,
        Source,
        Swaps,
    }
    /// <summary>
    /// Unknown (25) is a real pseudo-type name and is not the unassigned marker; that marker is
    /// Invalid (0).
    /// </summary>
    public enum PseudoTypeType
    {
        Invalid,
        Any,
        AnyElement,
        AnyArray,
        AnyNonArray,
        AnyEnum,
        AnyRange,
        AnyMultiRange,
        AnyCompatible,
        AnyCompatibleArray,
        AnyCompatibleNonArray,
        AnyCompatibleRange,
        AnyCompatibleMultiRange,
        Cstring,
        Internal,
        LanguageHandler,
        FdwHandler,
        TableAmHandler,
        IndexAmHandler,
        TsmHandler,
        Record,
        Trigger,
        EventTrigger,
        PgDdlCommand,
        Void,
        Unknown,
    }
    public enum QuantifiedComparisonType
    {
        Invalid,
        All,
        Some, // OR ANY
    }
    /// <summary>
    /// Alphabetical after Invalid, from ConcatUnion (1) to UsePlan (33), so inserting a hint in
    /// order renumbers every later member.
    /// </summary>
    public enum QueryHintType
    {
        Invalid,
        ConcatUnion,
        DisableExternalPushdown,
        DisableOptimizedPlanForcing,
        DisableScaleoutExecution,
        ExpandViews,
        Fast,
        ForceExternalPushdown,
        ForceOrder,
        ForceScaleoutExecution,
        HashGroup,
        HashJoin,
        HashUnion,
        IgnoreNonclusteredColumnStoreIndex,
        KeepFixedPlan,
        KeepPlan,
        LoopJoin,
        MaxDop,
        MaxGrantPercent,
        MaxRecursion,
        MergeJoin,
        MergeUnion,
        MinGrantPercent,
        NoPerformanceSpool,
        Optimize,
        OrderGroup,
        ParameterizationForced,
        ParameterizationSimple,
        QueryTraceOn,
        Recompile,
        RobustPlan,
        TableHint,
        UseHint,
        UsePlan,
    }
    /// <summary>
    /// None (0) comes before Invalid (1), so an unassigned value reads as None. Each set operator
    /// is followed by its ALL form, for example Union (2) and UnionAll (3). Union is 3 in
    /// MultisetOperationType, so map between the two by name.
    /// </summary>
    public enum QueryJoinType
    {
        None,
        Invalid,
        Union,
        UnionAll,
        Except,
        ExceptAll,
        Intersect,
        IntersectAll,
    }
    public enum QueryOptionType
    {
        Invalid,
        Label,
        Hint,
    }
    public enum RaisErrorOption
    {
        Invalid,
        Log,
        NoWait,
        SetError,
    }
    /// <summary>
    /// Alphabetical, so the numbers do not follow severity: Exception is 2 and Warning is 6.
    /// Comparing levels numerically does not rank them.
    /// </summary>
    public enum RaiseLevelType
    {
        Invalid,
        Debug,
        Exception,
        Info,
        Log,
        Notice,
        Warning,
    }
    public enum ReferencingClauseItemType
    {
        Invalid,
        New,
        Old,
        Parent,
    }
    /// <summary>
    /// NotSpecified (1) is separate from the unassigned Invalid (0).
    /// </summary>
    public enum ReferentialActionType
    {
        Invalid,
        NotSpecified,
        Cascade,
        CurrentTimestamp,
        NoAction,
        Restrict,
        SetNull,
        SetDefault,
    }
    public enum RowsetFunctionLimitedType
    {
        Invalid,
        OpenRowset,
        OpenQuery,
        OpenDataSource,
    }
    public enum SchemaElementType
    {
        Invalid,
        Deny,
        Grant,
        Revoke,
        Table,
        View,
    }
    public enum SearchClauseType
    {
        Invalid,
        Breadth,
        Depth,
    }
    public enum SegmentAttributesClauseItemType
    {
        Invalid,
        LoggingClause,
        PhysicalAttributesClause,
        Tablespace,
    }
    /// <summary>
    /// These names differ from CreateSequenceType in spelling and position. Cache is 1 here and 9
    /// there, and there are pairs such as IncrementBy and Increment, MaxValue and Maxvalue, so
    /// moving between the two needs an explicit name mapping.
    /// </summary>
    public enum SequenceOptionType
    {
        Invalid,
        Cache,
        Cycle,
        IncrementBy,
        MaxValue,
        MinValue,
        NoCache,
        NoCycle,
        NoMaxValue,
        NoMinValue,
        StartWith,
        StartWithLimit,
        Order,
        NoOrder,
        Restart,
    }
    public enum SetAssignItemType
    {
        Invalid,
        ColumnExpression,
        ColumnListExpressions,
        ColumnListSubSelect, // Only SubSelect, not SubSelectAvoid
        MethodCall,
    }
    public enum SetFunctionExpressionType
    {
        Invalid,
        AggregateOrAnalytic,
        Mining,
        OrderBy,
        PartitionOrderBy,
    }
    /// <summary>
    /// Alphabetical after Invalid, from AnsiDefaults (1) to XactAbort (23). AnsiNullDefaultOff (2)
    /// and AnsiNullDefaultOn (3) are separate options, not one option with an on/off setting.
    /// </summary>
    public enum SetOnOffItemType
    {
        Invalid,
        AnsiDefaults,
        AnsiNullDefaultOff,
        AnsiNullDefaultOn,
        AnsiNulls,
        AnsiPadding,
        AnsiWarnings,
        ArithAbort,
        ArithIgnore,
        ConcatNullYieldsNull,
        CursorCloseOnCommit,
        FmtOnly,
        ForcePlan,
        ImplicitTransactions,
        NoCount,
        NoExec,
        NumericRoundAbort,
        ParseOnly,
        QuotedIdentifier,
        RemoteProcTransactions,
        ShowPlanAll,
        ShowPlanText,
        ShowPlanXml,
        XactAbort,
    }
    public enum SetScope
    {
        Invalid,
        Session,
        Local,
    }
    /// <summary>
    /// No Invalid member, so an unassigned value reads as SingleColumn (0).
    /// </summary>
    public enum SetScopeType
    {
        SingleColumn, // IDENTITY_INSERT Table 
        MultiColumns, // IDENTITY_INSERT ALL
    }
}
