/*
 * Declares the fixed label sets that parsed script statements are tagged with, one enum for each
 * kind of choice: sub-clauses of ALTER and CREATE, backup, restore and bulk-load options, audit
 * groups, data types, index options, query clauses and operators. None of the enums assigns
 * explicit values, so members are numbered from 0 in declaration order. Every enum starts with
 * Invalid at 0, which is what default(T) and any field that is never assigned read as. Many member
 * names recur across enums (DefaultDatabase, MaxDop, Path, Null), but their numbers differ, so a
 * value means something only inside its own type. Only AssignmentOperatorType, IndexType,
 * BulkInsertOptionType and ClusteringTableOptionType are public; the rest can be used only inside this assembly.
 */
using System;

namespace Parser.TSQL.Base
{
    /// <summary>
    /// Off is 2 and On is 3, so these values do not line up with a 0/1 or false/true switch; a zero
    /// value is Invalid, not Off.
    /// </summary>
    internal enum AlterServerConfigurationMemoryOptimizedType
    {
        Invalid,
        HybridBufferPool,
        Off,
        On,
        TempDbMetadata
    }

    internal enum AlterServerConfigurationType
    {
        Invalid,
        BufferPoolExtension,
        DiagnosticLog,
        FailoverCluster,
        HadrClusterContext,
        MemoryOptimized,
        ProcessAffinity,
        SoftNuma
    }

    internal enum AlterServerRoleType
    {
        Invalid,
        AddMember,
        DropMember,
        WithName
    }

    internal enum AlterServiceMasterKeyType
    {
        Invalid,
        Regenerate,
        WithNewAccount,
        WithOldAccount
    }

    internal enum AlterServiceOptionType
    {
        Invalid,
        AddContract,
        DropContract
    }

    internal enum AlterSymmetricKeyType
    {
        Invalid,
        AddEncryption,
        DropEncryption
    }

    /// <summary>
    /// Shares many names with ColumnDefinitionOption but not their numbers: Identity is 5 here and
    /// 9 there, Null is 8 here and 13 there. Casting between the two enums would therefore attach
    /// the wrong label to an item.
    /// </summary>
    internal enum AlterTableColumnDefinitionItemType
    {
        Invalid,
        Collate,
        Default,
        Encrypted,
        FileStream,
        Identity,
        Masked,
        NotNull,
        Null,
        RowGuidCol,
        Sparse
    }

    internal enum AlterTableConstraintType
    {
        Invalid,
        Check,
        Connection,
        Default,
        ForeignKey,
        PrimaryKey,
        Unique
    }

    internal enum AlterTableDropItemType
    {
        Invalid,
        DropColumn,
        DropConstraint,
        DropPeriodForSystemTime
    }

    /// <summary>
    /// Most members are alphabetical, but SplitRange, MergeRange and SwitchPartition come last in
    /// that order, so MergeRange is 19 and SplitRange 18. Numbers follow the listed order, not the
    /// alphabet. Adding a member anywhere but the end renumbers everything after it.
    /// </summary>
    internal enum AlterTableType
    {
        Invalid,
        Add,
        AlterColumn,
        Constraint,
        DisableChangeTracking,
        DisableFileTableNamespace,
        DisableTrigger,
        Drop,
        EnableChangeTracking,
        EnableFileTableNamespace,
        EnableTrigger,
        RebuildPartition,
        SetDataDeletion,
        SetFileStreamOn,
        SetFileTableDirectory,
        SetLockEscalation,
        SetRemoteDataArchive,
        SetSystemVersioning,
        SplitRange,
        MergeRange,
        SwitchPartition
    }

    internal enum AlterUserItemType
    {
        Invalid,
        AllowEncryptedValueModifications,
        DefaultLanguage,
        DefaultSchema,
        Login,
        Name,
        Password
    }

    internal enum AlterWorkloadGroupItemType
    {
        Invalid,
        GroupMaxRequests,
        Importance,
        MaxDop,
        RequestMaxCpuTimeSec,
        RequestMaxMemoryGrantPercent,
        RequestMemoryGrantTimeoutSec
    }

    internal enum AssemblyOptionType
    {
        Invalid,
        PermissionSet,
        UncheckedData,
        Visibility
    }

    /// <summary>
    /// Public, so code outside the assembly can hold and compare these values. Plain Assignment is
    /// 3, not 1, because the compound forms before it in the alphabet take 1 and 2.
    /// </summary>
    public enum AssignmentOperatorType
    {
        Invalid,
        AdditionAssignment,
        AndAssignment,
        Assignment,
        DivisionAssignment,
        ModuloAssignment,
        MultiplicationAssignment,
        OrAssignment,
        SubtractionAssignment,
        XorAssignment
    }

    internal enum AtomicSetOptionType
    {
        Invalid,
        DateFirst,
        DateFormat,
        DelayedDurability,
        Language,
        TransactionIsolationLevel
    }

    /// <summary>
    /// Action groups (names ending in Group) and single actions such as Delete, Insert or Select
    /// share one number range, so a value alone does not say which kind it is unless it is matched
    /// against the names. DbccGroup is 20 and Delete is 21.
    /// </summary>
    internal enum AuditActionSpecificationItemType
    {
        Invalid,
        Application_Role_ChangePasswordGroup,
        AuditChangeGroup,
        Backup_RestoreGroup,
        Batch_CompletedGroup,
        BatchStartedGroup,
        BrokerLoginGroup,
        DatabaseChangeGroup,
        DatabaseLogoutGroup,
        DatabaseMirroringLoginGroup,
        DatabaseObjectAccessGroup,
        DatabaseObjectChangeGroup,
        DatabaseObjectOwnershipChangeGroup,
        DatabaseObjectPermissionChangeGroup,
        DatabaseOperationGroup,
        DatabaseOwnershipChangeGroup,
        DatabasePermissionChangeGroup,
        DatabasePrincipalChangeGroup,
        DatabasePrincipalImpersonationGroup,
        DatabaseRoleMemberChangeGroup,
        DbccGroup,
        Delete,
        Execute,
        FailedDatabaseAuthenticationGroup,
        FailedLoginGroup,
        FulltextGroup,
        Insert,
        LedgerOperationGroup,
        LoginChangePasswordGroup,
        LogoutGroup,
        Receive,
        References,
        SchemaObjectAccessGroup,
        SchemaObjectChangeGroup,
        SchemaObjectOwnershipChangeGroup,
        SchemaObjectPermissionChangeGroup,
        Select,
        SensitiveBatchCompletedGroup,
        SensitiveBatchStartedGroup,
        SensitiveServerObjectChangeGroup,
        ServerObjectOwnershipChangeGroup,
        ServerObjectPermissionChangeGroup,
        ServerOperationGroup,
        ServerPermissionChangeGroup,
        ServerPrincipalChangeGroup,
        ServerPrincipalImpersonationGroup,
        ServerRoleMemberChangeGroup,
        ServerStateChangeGroup,
        SuccessfulDatabaseAuthenticationGroup,
        SuccessfulLoginGroup,
        TraceChangeGroup,
        TransactionGroup,
        Update,
        UserChangePasswordGroup,
        UserDefinedAuditGroup
    }

    internal enum AuditOptionOnFailureType
    {
        Invalid,
        Continue,
        FailOperation,
        Shutdown
    }

    internal enum AuditOptionType
    {
        Invalid,
        OnFailure,
        QueueDelay,
        State
    }

    internal enum AuthorizationClassType
    {
        Invalid,
        Assembly,
        AsymmetricKey,
        AvailabilityGroup,
        Certificate,
        Contract,
        Database,
        Endpoint,
        FullTextCatalog,
        FullTextStoplist,
        MessageType,
        Object,
        RemoteServiceBinding,
        Role,
        Route,
        Schema,
        SearchPropertyList,
        ServerRole,
        Service,
        SymmetricKey,
        Type,
        XmlSchemaCollection
    }

    /// <summary>
    /// None is 1 and is a real choice, distinct from Invalid at 0; an unset field reads as Invalid,
    /// never as None.
    /// </summary>
    internal enum AutomatedBackupPreferenceType
    {
        Invalid,
        None,
        Primary,
        Secondary,
        SecondaryOnly
    }

    internal enum BackupDeviceType
    {
        Invalid,
        Disk,
        Name,
        Tape,
        Url
    }

    internal enum BackupLogOptionType
    {
        Invalid,
        General,
        Log
    }

    /// <summary>
    /// Holds the same names as some members of GeneralBackupOptionType with different numbers:
    /// NoLog is 1 here but 23 there, and NoRecovery is 2 here but 24 there.
    /// </summary>
    internal enum BackupLogSpecificOptionType
    {
        Invalid,
        NoLog,
        NoRecovery,
        NoTruncate,
        Standby,
        TruncateOnly
    }

    internal enum BeginDialogConversationOptionType
    {
        Invalid,
        Encryption,
        Lifetime,
        RelatedConversation,
        RelatedConversationGroup
    }

    internal enum BlockDmlOperationType
    {
        Invalid,
        AfterInsert,
        AfterUpdate,
        BeforeDelete,
        BeforeUpdate
    }

    public enum BulkInsertOptionType
    {
        Invalid,
        BatchSize,
        CheckConstraints,
        CodePage,
        DataFileType,
        DataSource,
        ErrorFile,
        ErrorFileDataSource,
        FieldQuote,
        FieldTerminator,
        FireTriggers,
        FirstRow,
        Format,
        FormatFile,
        FormatFileDataSource,
        KeepIdentity,
        KeepNulls,
        KilobytesPerBatch,
        LastRow,
        MaxErrors,
        Order,
        RowsPerBatch,
        RowTerminator,
        Tablock
    }

    public enum ClusteringTableOptionType
    {
        Invalid,
        ClusteredIndex,
        ColumnsIndexOrder,
        ColumnstoreIndex,
        Heap,
        ClusterBy
    }

    /// <summary>
    /// Compared with AlterTableConstraintType, the numbers drift apart after Check. ForeignKey is 3
    /// here and 4 there, because that enum puts Connection at 2. The unique case is UniqueKey (6)
    /// here and Unique (6) there.
    /// </summary>
    internal enum ColumnConstraintType
    {
        Invalid,
        Check,
        Default,
        ForeignKey,
        Nullability,
        PrimaryKey,
        UniqueKey
    }

    internal enum ColumnDefinitionOption
    {
        Invalid,
        Collate,
        ColumnConstraint,
        ColumnIndex,
        EncryptedWithTypeDeterministic,
        EncryptedWithTypeRandomized,
        Filestream,
        GeneratedAlwaysAsRowEnd,
        GeneratedAlwaysAsRowStart,
        Identity,
        Masked,
        NotForReplication,
        NotNull,
        Null,
        RowGuidCol,
        Sparse
    }

    internal enum ColumnExpressionType
    {
        Invalid,
        Standard,
        VarOperation
    }

    internal enum CommitTranType
    {
        Invalid,
        Transaction,
        Work
    }

    internal enum ContainsFunctionParameterType
    {
        Invalid,
        ColumnList,
        Property,
        SingleColumn,
        Star
    }

    internal enum CreateColumnEncryptionKeySubItemType
    {
        Invalid,
        ColumnMasterKeAlgorithm,
        ColumnMasterKey,
        EncryptedValue
    }

    internal enum CreateColumnMasterKeyItemType
    {
        Invalid,
        EnclaveComputations,
        KeyPath,
        KeyStoreProviderName
    }

    internal enum CreateDatabaseOptionType
    {
        Invalid,
        DbChaining,
        DefaultFullTextLanguage,
        DefaultLanguage,
        Filestream,
        NestedTriggers,
        PersistentLogBuffer,
        TransformNoiseWords,
        Trustworthy,
        TwoDigitYearCutoff
    }

    internal enum CreateExternalTableType
    {
        Invalid,
        Standard,
        Select
    }

    internal enum CreateLoginType
    {
        Invalid,
        CheckExpiration,
        CheckPolicy,
        Credential,
        DefaultDatabase,
        DefaultLanguage,
        Password,
        Sid
    }

    internal enum CreateLoginWindowsOptionType
    {
        Invalid,
        DefaultDatabase,
        DefaultLanguage
    }

    internal enum CreateSecurityPolicyItemType
    {
        Invalid,
        Add,
        AddBlock,
        AddFilter
    }

    internal enum CreateServerAuditType
    {
        Invalid,
        ExternalMonitor,
        ToApplicationLog,
        ToFile,
        ToSecurityLog,
        ToUrl
    }

    internal enum CreateUserOptionType
    {
        Invalid,
        AllowEncryptedValueModifications,
        DefaultLanguage,
        DefaultSchema,
        Password,
        Sid
    }

    internal enum CreateUserType
    {
        Invalid,
        FromAsymmetricKey,
        FromCertificate,
        FromExternalProvider,
        FromLogin,
        WindowsPrincipal,
        WithoutLogin
    }

    internal enum CryptoType
    {
        Invalid,
        AsymmetricKey,
        Certificate
    }

    /// <summary>
    /// Default (1) is an ordinary member; only Invalid (0) is what an unassigned field holds.
    /// </summary>
    internal enum CursorType
    {
        Invalid,
        Default,
        Dynamic,
        FastForward,
        Keyset,
        Static
    }

    /// <summary>
    /// Unknown is 4, a value that must be set on purpose; it is not the zero default.
    /// </summary>
    internal enum CursorUpdateMode
    {
        Invalid,
        Optimistic,
        ReadOnly,
        ScrollLocks,
        Unknown
    }

    internal enum DataCompressionType
    {
        Invalid,
        Columnstore,
        ColumnstoreArchive,
        None,
        Page,
        Row
    }

    /// <summary>
    /// Max-length forms are separate members, not a size on the base type: NVarchar is 21 and
    /// NVarcharMax 22, Varchar 39 and VarcharMax 40. UserDefined (36) covers type names that are
    /// not in the list.
    /// </summary>
    internal enum DataType
    {
        Invalid,
        BigInt,
        Binary,
        Bit,
        Char,
        Cursor,
        Date,
        DateTime,
        DateTime2,
        DateTimeOffset,
        Decimal,
        Float,
        Geography,
        Geometry,
        HierarchyId,
        Image,
        Int,
        Money,
        NChar,
        NText,
        Numeric,
        NVarchar,
        NVarcharMax,
        Real,
        RowVersion,
        SmallDateTime,
        SmallInt,
        SmallMoney,
        SqlVariant,
        SysName,
        Table,
        Text,
        Time,
        TimeStampRowId,
        TinyInt,
        UniqueIdentifier,
        UserDefined,
        VarBinary,
        VarBinaryMax,
        Varchar,
        VarcharMax,
        Xml
    }

    /// <summary>
    /// Three sizing shapes besides Invalid: Precision (1), PrecisionScale (2) and Standalone (3).
    /// </summary>
    internal enum DataTypeSizeFormat
    {
        Invalid,
        Precision,
        PrecisionScale,
        Standalone
    }

    internal enum DatabaseFilestreamOptionType
    {
        Invalid,
        DirectoryName,
        NonTransactedAccess
    }

    /// <summary>
    /// The six members after Invalid are every possible order of d, m and y (3 × 2 × 1 = 6), so
    /// each spelling matches exactly one value.
    /// </summary>
    internal enum DateFormatType
    {
        Invalid,
        Dmy,
        Dym,
        Mdy,
        Myd,
        Ydm,
        Ymd
    }

    internal enum DbccType
    {
        Invalid,
        CheckAlloc,
        CheckCatalog,
        CheckConstraints,
        CheckDb,
        CheckFileGroup,
        CheckIdent,
        CheckTable,
        CleanTable,
        CloneDatabase,
        DbReindex,
        DllNameFree,
        DropCleanBuffers,
        FreeProcCache,
        FreeSessionCache,
        FreeSystemCache,
        Help,
        IndexBuffer,
        IndexDefrag,
        OpenTran,
        OutputBuffer,
        ProcCache,
        ShowContig,
        ShowStatistics,
        ShrinkDatabase,
        ShrinkFile,
        SqlPerf,
        TraceOff,
        TraceOn,
        TraceStatus,
        UpdateUsage,
        UserOptions
    }

    /// <summary>
    /// Expression (1) sits beside the named levels High, Low and Normal, so a priority given as an
    /// expression has its own value rather than mapping to a level.
    /// </summary>
    internal enum DeadlockPriorityType
    {
        Invalid,
        Expression,
        High,
        Low,
        Normal
    }

    internal enum DeclareType
    {
        Invalid,
        Cursor,
        Variables
    }

    /// <summary>
    /// Has the same members in the same order as EncryptingMechanismType, so the numbers match:
    /// AsymmetricKey 1, Certificate 2, Password 3, SymmetricKey 4.
    /// </summary>
    internal enum DecryptionMechanismType
    {
        Invalid,
        AsymmetricKey,
        Certificate,
        Password,
        SymmetricKey
    }

    internal enum DerivedTableType
    {
        Invalid,
        Delete,
        Insert,
        Merge,
        Subquery,
        Update,
        Values
    }

    internal enum DistributionTableOptionType
    {
        Invalid,
        Hash,
        Replicate,
        RoundRobin
    }

    /// <summary>
    /// MaxDop is 1 here, 2 in DropClusteredIndexOptionType and 8 in IndexOptionType, so the same
    /// option name has three different numbers across these enums.
    /// </summary>
    internal enum DropClusteredConstraintOptionType
    {
        Invalid,
        MaxDop,
        MoveTo,
        Online
    }

    internal enum DropClusteredIndexOptionType
    {
        Invalid,
        FileStreamOn,
        MaxDop,
        MoveTo,
        Online
    }

    internal enum DropEventNotificationType
    {
        Invalid,
        Database,
        Queue,
        Server
    }

    internal enum DropTriggerScope
    {
        Invalid,
        None,
        OnAllServer,
        OnDatabase
    }

    internal enum EncryptingMechanismType
    {
        Invalid,
        AsymmetricKey,
        Certificate,
        Password,
        SymmetricKey
    }

    internal enum EncryptorOptionType
    {
        Invalid,
        AsummetricKey,
        Certificate
    }

    /// <summary>
    /// Caller is 1 both here and in ExecuteAsWhat, but the members after it differ (LiteralName 2
    /// here, Expression 2 there), so only Caller keeps its number across a cast.
    /// </summary>
    internal enum ExecuteAsType
    {
        Invalid,
        Caller,
        LiteralName,
        Owner,
        Self
    }

    internal enum ExecuteAsWhat
    {
        Invalid,
        Caller,
        Expression,
        Login,
        User
    }

    /// <summary>
    /// ResultSets, ResultSetsNone and ResultSetsUndefined are three separate values (2, 3, 4), so
    /// checking for ResultSets alone does not match the other two.
    /// </summary>
    internal enum ExecuteOptionType
    {
        Invalid,
        Recompile,
        ResultSets,
        ResultSetsNone,
        ResultSetsUndefined
    }

    internal enum ExternalResourcePoolItemType
    {
        Invalid,
        MaxCpuPercent,
        MaxMemoryPercent,
        MaxProcesses
    }

    /// <summary>
    /// Listed out of alphabetical order: Location is 1, DataSource 2, FileFormat 3 and RejectOption
    /// 4.
    /// </summary>
    internal enum ExternalTableOptionType
    {
        Invalid,
        Location,
        DataSource,
        FileFormat,
        RejectOption
    }

    /// <summary>
    /// Unspecified is the last member, at 7. It is a value that has to be assigned; a fetch whose
    /// mode field was never set reads as Invalid instead.
    /// </summary>
    internal enum FetchMode
    {
        Invalid,
        Absolute,
        First,
        Last,
        Next,
        Prior,
        Relative,
        Unspecified
    }

    internal enum FileOrFilegroupType
    {
        Invalid,
        File,
        Filegroup
    }

    /// <summary>
    /// Absent (1) and None (2) are distinct members, and neither is the zero default.
    /// </summary>
    internal enum ForClauseElementsModifierType
    {
        Invalid,
        Absent,
        None,
        XsInil
    }

    /// <summary>
    /// Auto and Path are 1 and 2 here, but in ForClauseXmlType Path is 3 (Explicit takes 2), so a
    /// numeric cast between the two would turn Path into Explicit.
    /// </summary>
    internal enum ForClauseJsonType
    {
        Invalid,
        Auto,
        Path
    }

    internal enum ForClauseType
    {
        Invalid,
        Browse,
        Json,
        Xml
    }

    internal enum ForClauseXmlType
    {
        Invalid,
        Auto,
        Explicit,
        Path,
        Raw
    }

    internal enum ForXmlDirective
    {
        Invalid,
        Base64,
        Elements,
        Root,
        Type,
        XmlData,
        XmlSchema
    }

    /// <summary>
    /// Undefined (5) is an explicit member, separate from both NoAction (2) and the zero Invalid.
    /// </summary>
    internal enum ForeignKeyAction
    {
        Invalid,
        Cascade,
        NoAction,
        SetDefault,
        SetNull,
        Undefined
    }

    internal enum FreeTextFunctionParameterType
    {
        Invalid,
        ColumnList,
        SingleColumn,
        Star
    }

    internal enum FullTextSearchFunctionType
    {
        Invalid,
        ContainsTable,
        FreeTextTable
    }

    /// <summary>
    /// Called (1) and ReturnsNull (2) do not share numbers with CalledOnNullInput (1) and
    /// ReturnsNullOnNullInput (6) in FunctionOptionType.
    /// </summary>
    internal enum FunctionOnNullInput
    {
        Invalid,
        Called,
        ReturnsNull
    }

    /// <summary>
    /// On and off settings are separate members (InlineOff 4, InlineOn 5) rather than one member
    /// with a flag.
    /// </summary>
    internal enum FunctionOptionType
    {
        Invalid,
        CalledOnNullInput,
        Encryption,
        ExecuteAs,
        InlineOff,
        InlineOn,
        NativeCompilation,
        ReturnsNullOnNullInput,
        SchemaBinding
    }

    internal enum FunctionType
    {
        Invalid,
        BeginAtomic,
        Block,
        ExternalName,
        Select
    }

    /// <summary>
    /// An option and its negation are separate members, for example Compression 4 and NoCompression
    /// 20, or Init 14 and NoInit 22, so both must be matched when checking for one setting.
    /// </summary>
    internal enum GeneralBackupOptionType
    {
        Invalid,
        BlockSize,
        BufferCount,
        Checksum,
        Compression,
        ContinueAfterError,
        CopyOnly,
        Credential,
        Description,
        Differential,
        Encryption,
        ExpireDate,
        FileSnapshot,
        Format,
        Init,
        MaxTransferSize,
        MediaDescription,
        MediaName,
        Name,
        NoChecksum,
        NoCompression,
        NoFormat,
        NoInit,
        NoLog,
        NoRecovery,
        NoRewind,
        NoSkip,
        NoTruncate,
        NoUnload,
        Restart,
        RetainDays,
        Rewind,
        Skip,
        StandBy,
        Stats,
        StopOnError,
        TruncateOnly,
        Unload
    }

    /// <summary>
    /// BlockSize 1, BufferCount 2 and Checksum 3 match GeneralBackupOptionType, but the numbers
    /// split at 4: ContinueAfterError here, Compression there. Equal numbers past that point do not
    /// mean equal options.
    /// </summary>
    internal enum GeneralRestoreOptionType
    {
        Invalid,
        BlockSize,
        BufferCount,
        Checksum,
        ContinueAfterError,
        Credential,
        DatabaseName,
        EnableBroker,
        ErrorBrokerConversations,
        File,
        Filestream,
        KeepCdc,
        KeepReplication,
        MaxTransferSize,
        MediaName,
        MediaPassword,
        Move,
        NewBroker,
        NoChecksum,
        NoRecovery,
        NoRewind,
        NoUnload,
        Password,
        Recovery,
        Replace,
        Restart,
        RestrictedUser,
        Rewind,
        StandBy,
        Stats,
        StopAt,
        StopAtMark,
        StopBeforeMark,
        StopOnError,
        Unload
    }

    internal enum GenerateAsType
    {
        Invalid,
        Row,
        SequenceNumber,
        TransactionId
    }

    internal enum GenerateNewKeysDateOptionsType
    {
        Invalid,
        ExpiryDate,
        StartDate
    }

    internal enum GeneratedAtType
    {
        Invalid,
        End,
        Start
    }

    internal enum GraphType
    {
        Invalid,
        Edge,
        Node
    }

    internal enum GroupByClauseItemType
    {
        Invalid,
        Expression,
        GroupingSets,
        RollupCube
    }

    internal enum GroupByClauseType
    {
        Invalid,
        GroupingSets,
        NonAnsi
    }

    internal enum GroupByWith
    {
        Invalid,
        Cube,
        Rollup
    }

    internal enum GroupingSetItemType
    {
        Invalid,
        Cube,
        Rollup,
        Simple
    }

    /// <summary>
    /// Members are alphabetical, so MaxDop is 8 and FillFactor 6. These numbers do not match the
    /// MaxDop value in either drop-clustered option enum.
    /// </summary>
    internal enum IndexOptionType
    {
        Invalid,
        AllowPageLocks,
        AllowRowLocks,
        CompressionDelay,
        DataCompression,
        DropExisting,
        FillFactor,
        IgnoreDupKey,
        MaxDop,
        MaxDuration,
        Online,
        OptimizeForSequentialKey,
        PadIndex,
        Resumable,
        SortInTempDB,
        StatisticsIncremental,
        StatisticsNoRecompute,
        XmlCompression
    }

    /// <summary>
    /// Public. Unknown (10) is a real member distinct from Invalid (0), and Unique (9) is listed as
    /// a type alongside Clustered and NonClustered, not as a separate property.
    /// </summary>
    public enum IndexType
    {
        Invalid,
        Clustered,
        ClusteredColumnstore,
        Columnstore,
        NonClustered,
        NonClusteredColumnstore,
        NonClusteredHash,
        Spatial,
        Standard,
        Unique,
        Unknown,
        Xml
    }

    internal enum InsertTargetType
    {
        Invalid,
        Object,
        RowsetFunction
    }

    internal enum JsonDirectiveType
    {
        Invalid,
        IncludeNullValues,
        Root,
        WithoutArrayWrapper
    }

    /// <summary>
    /// None (3) is a chosen value, placed after Clustered (1) and NonClustered (2); it is not the
    /// zero default.
    /// </summary>
    internal enum KeyClusteredType
    {
        Invalid,
        Clustered,
        NonClustered,
        None
    }

    internal enum KillWithType
    {
        Invalid,
        Commit,
        Rollback,
        StatusOnly
    }

    /// <summary>
    /// None is 3 and comes after Lcid (1) and Name (2); an unset language reads as Invalid, not
    /// None.
    /// </summary>
    internal enum LanguageType
    {
        Invalid,
        Lcid,
        Name,
        None
    }

    internal enum LedgerViewType
    {
        Invalid,
        OperationType,
        OperationTypeDesc,
        SequenceNumber,
        TransactionId
    }

    internal enum LockEscalationType
    {
        Invalid,
        Auto,
        Disable,
        Table
    }

    internal enum MergeMatchType
    {
        Invalid,
        Matched,
        NotMatchedBySource,
        NotMatchedByTarget
    }

    internal enum MergeMatchedType
    {
        Invalid,
        Delete,
        Set
    }

    internal enum MergeNotMatchedType
    {
        Invalid,
        DefaultValues,
        Values
    }

    internal enum MigrationStateType
    {
        Invalid,
        Inbound,
        Outbound,
        Paused
    }

    internal enum ModifyListenerOptionType
    {
        Invalid,
        AddIp,
        Port
    }

    /// <summary>
    /// NotSpecified is 2, between NotNull (1) and Null (3), so sorting by value does not group the
    /// explicit settings together.
    /// </summary>
    internal enum NullabilityType
    {
        Invalid,
        NotNull,
        NotSpecified,
        Null
    }

    /// <summary>
    /// Unknown is 5, the last member, and is separate from Invalid.
    /// </summary>
    internal enum OdbcExpressionType
    {
        Invalid,
        Date,
        Function,
        Time,
        TimeStamp,
        Unknown
    }

    /// <summary>
    /// Off is 1 and On is 2, so casting to or from a 0/1 flag gives the wrong member, and 0 is
    /// Invalid.
    /// </summary>
    internal enum OnOffType
    {
        Invalid,
        Off,
        On
    }

    /// <summary>
    /// Covers several of the same options as BulkInsertOptionType, with different spelling and
    /// numbers: Codepage is 1 here and CodePage 3 there, and Firstrow is 5 here and FirstRow 11
    /// there.
    /// </summary>
    internal enum OpenRowsetBulkOptionType
    {
        Invalid,
        Codepage,
        Datasource,
        Errorfile,
        ErrorfileDataSource,
        FieldQuote,
        Firstrow,
        Format,
        FormatFile,
        FormatFileDataSource,
        Lastrow,
        Maxerrors,
        Order,
        RowsPerBatch
    }

    /// <summary>
    /// Values run in alphabetical order, not by operator precedence: Addition is 1, Multiplication
    /// 14 and Or 19. Values are sequential and not powers of two, so combining them bitwise
    /// produces other members, not sets of operators.
    /// </summary>
    internal enum OperatorType
    {
        Invalid,
        Addition,
        And,
        BitwiseAnd,
        BitwiseOr,
        BitwiseXor,
        Division,
        Equality,
        GreaterThan,
        GreaterThanOrEqual,
        Inequality,
        LessThan,
        LessThanOrEqual,
        Modulo,
        Multiplication,
        NotGreaterThan,
        NotLessThan,
        OldStyleLeftJoin,
        OldStyleRightJoin,
        Or,
        Subtraction
    }

    /// <summary>
    /// Unknown (1) comes before Variables (2) and must be assigned explicitly.
    /// </summary>
    internal enum OptimizeForType
    {
        Invalid,
        Unknown,
        Variables
    }

    internal enum ParameterDeclarationType
    {
        Invalid,
        In,
        InOut,
        Out
    }

    internal enum PartitionRangeType
    {
        Invalid,
        Left,
        Right
    }

    internal enum PasswordOptionType
    {
        Invalid,
        MustChange,
        Unlock
    }

    internal enum PercentileFunctionType
    {
        Invalid,
        PercentileCont,
        PercentileDisc
    }

    /// <summary>
    /// Singular and plural spellings are separate members (Day 1 and Days 2, Year 7 and Years 8),
    /// so checking for one unit must match both values.
    /// </summary>
    internal enum PeriodUnit
    {
        Invalid,
        Day,
        Days,
        Month,
        Months,
        Week,
        Weeks,
        Year,
        Years
    }
}
