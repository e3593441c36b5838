/*
 * Declares the fixed label sets that parsed T-SQL constructs are tagged with; none of the types
 * holds data or behaviour, so meaning comes only from which member is chosen. Each member takes
 * the integer value of its position, starting at zero. Almost every enum puts Invalid first, so a
 * default or never-assigned field reads as Invalid rather than as a real option. Names repeat
 * across enums with different numbers, so moving a label from one enum to another has to go by
 * name, because a numeric cast matches by position.
 */
namespace Parser.TSQL.Base
{
	/// <summary>
	/// Invalid is zero, and the other members follow in alphabetical order, so Alter is 3.
	/// Inserting a permission shifts the numeric value of every member after it, which changes any
	/// stored or compared integer.
	/// </summary>
	internal enum PermissionType
	{
		Invalid,
		AdministerBulkOperations,
		AdministerDatabaseBulkOperations,
		Alter,
		AlterAnyApplicationRole,
		AlterAnyAssembly,
		AlterAnyAsymmetricKey,
		AlterAnyAvailabilityGroup,
		AlterAnyCertificate,
		AlterAnyColumnEncryptionKey,
		AlterAnyColumnMasterKeyDefinition,
		AlterAnyConnection,
		AlterAnyContract,
		AlterAnyCredential,
		AlterAnyDatabase,
		AlterAnyDatabaseAudit,
		AlterAnyDatabaseDdlTrigger,
		AlterAnyDatabaseEventNotification,
		AlterAnyDatabaseEventSession,
		AlterAnyDatabaseScopedConfiguration,
		AlterAnyDataspace,
		AlterAnyEndpoint,
		AlterAnyEventNotification,
		AlterAnyEventSession,
		AlterAnyExternal,
		AlterAnyExternalDataSource,
		AlterAnyExternalFileFormat,
		AlterAnyExternalLibrary,
		AlterAnyFullTextCatalog,
		AlterAnyLinkedServer,
		AlterAnyLogin,
		AlterAnyMask,
		AlterAnyMessageType,
		AlterAnyRemoteServiceBinding,
		AlterAnyRole,
		AlterAnyRoute,
		AlterAnySchema,
		AlterAnySecurityPolicy,
		AlterAnySensitivityClassification,
		AlterAnyServerAudit,
		AlterAnyServerRole,
		AlterAnyService,
		AlterAnySymmetricKey,
		AlterAnyUser,
		AlterResources,
		AlterServerState,
		AlterSettings,
		AlterTrace,
		Authenticate,
		AuthenticateServer,
		BackupDatabase,
		BackupLog,
		Checkpoint,
		Connect,
		ConnectAnyDatabase,
		ConnectReplication,
		ConnectSql,
		Control,
		ControlServer,
		CreateAggregate,
		CreateAnyDatabase,
		CreateAnyExternalLibrary,
		CreateAssembly,
		CreateAsymmetricKey,
		CreateAvailabilityGroup,
		CreateCertificate,
		CreateContract,
		CreateDatabase,
		CreateDatabaseDdlEventNotification,
		CreateDdlEventNotification,
		CreateDefault,
		CreateEndpoint,
		CreateFulltextCatalog,
		CreateFunction,
		CreateMessageType,
		CreateProcedure,
		CreateQueue,
		CreateRemoteServiceBinding,
		CreateRole,
		CreateRoute,
		CreateRule,
		CreateSchema,
		CreateSequence,
		CreateServerRole,
		CreateService,
		CreateSymmetricKey,
		CreateSynonym,
		CreateTable,
		CreateTraceEventNotification,
		CreateType,
		CreateView,
		CreateXmlSchemaCollection,
		Delete,
		Execute,
		ExecuteAccessAssembly,
		ExecuteAnyExternalEndpoint,
		ExecuteAnyExternalScript,
		ExecuteExternalScript,
		Impersonate,
		ImpersonateAnyLogin,
		Insert,
		KillDatabaseConnection,
		Receive,
		References,
		Select,
		SelectAllUserSecurables,
		Send,
		Showplan,
		Shutdown,
		SubscribeQueryNotifications,
		TakeOwnership,
		Unmask,
		UnsafeAssembly,
		Update,
		ViewAnyColumnEncryptionKeyDefinition,
		ViewAnyColumnMasterKeyDefinition,
		ViewAnyDatabase,
		ViewAnyDefinition,
		ViewChangeTracking,
		ViewDatabaseState,
		ViewDefinition,
		ViewServerState,
	}

	internal enum PlatformType
	{
		Invalid,
		Linux,
		Windows,
	}

	/// <summary>
	/// Separates a grant of every privilege from a named list, with Invalid as the unset state.
	/// </summary>
	internal enum PrivilegesType
	{
		Invalid,
		AllPrivileges,
		SpecificPrivileges,
	}

	internal enum ProcedureOptionType
	{
		Invalid,
		Encryption,
		ExecuteAs,
		NativeCompilation,
		Recompile,
		SchemaBinding,
	}

	internal enum QuantifiedComparisonType
	{
		Invalid,
		All,
		Some,
	}

	/// <summary>
	/// Recompile here is 29, while ProcedureOptionType.Recompile is 4, so a cast between the two
	/// enums lands on an unrelated member.
	/// </summary>
	internal enum QueryHintType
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
	/// None is a real member with value 3, distinct from Invalid at 0, so a query with no set
	/// operator can be told apart from one whose join kind was never assigned.
	/// </summary>
	internal enum QueryJoinType
	{
		Invalid,
		Except,
		Intersect,
		None,
		Union,
		UnionAll,
	}

	internal enum QueryOptionType
	{
		Invalid,
		Hint,
		Label,
	}

	/// <summary>
	/// Shares names with QueueSettingType but not numbers: Rebuild is 2 here and 3 there, because
	/// QueueSettingType has Activation ahead of it.
	/// </summary>
	internal enum QueueActionType
	{
		Invalid,
		MoveToFileGroup,
		Rebuild,
		Reorganize,
	}

	internal enum QueueSettingActivationItemExecuteAsType
	{
		Invalid,
		Owner,
		Self,
		Value,
	}

	internal enum QueueSettingActivationItemType
	{
		Invalid,
		Drop,
		ExecuteAs,
		MaxQueueReaders,
		ProcedureName,
		Status,
	}

	internal enum QueueSettingType
	{
		Invalid,
		Activation,
		MoveToFileGroup,
		Rebuild,
		Reorganize,
		Retention,
		Status,
	}

	internal enum RaisErrorOption
	{
		Invalid,
		Log,
		NoWait,
		SetError,
	}

	internal enum RebuildOptionType
	{
		Invalid,
		AllowPageLocks,
		AllowRowLocks,
		DataCompression,
		Fillfactor,
		IgnoreDupKey,
		Maxdop,
		MaxDuration,
		Online,
		PadIndex,
		Resumable,
		SortInTempdb,
		StatisticsIncremental,
		StatisticsNoRecompute,
		XmlCompression,
	}

	/// <summary>
	/// Members are not alphabetical: Value is 1 and Percentage is 2.
	/// </summary>
	internal enum RejectTypeType
	{
		Invalid,
		Value,
		Percentage,
	}

	internal enum RemoteDataArchiveType
	{
		Invalid,
		OffWithoutDataRecovery,
		On,
		Options,
	}

	internal enum ReorganizeIndexOptionType
	{
		Invalid,
		CompressAllRowGroups,
		LobCompaction,
	}

	internal enum ResourcePoolItemAffinitySchedulerType
	{
		Invalid,
		AutoScheduler,
		NumaRanges,
		SchedulerRanges,
	}

	internal enum ResourcePoolItemType
	{
		Invalid,
		AffinityScheduler,
		CapCpuPercent,
		MaxCpuPercent,
		MaxIopsPerVolume,
		MaxMemoryPercent,
		MinCpuPercent,
		MinIopsPerVolume,
		MinMemoryPercent,
	}

	internal enum RestoreType
	{
		Invalid,
		Database,
		FileListOnly,
		HeaderOnly,
		LabelOnly,
		Log,
		MasterKey,
		RewindOnly,
		ServiceMasterKey,
		SymmetricKey,
		VerifyOnly,
	}

	internal enum ResultSetsDefinitionType
	{
		Invalid,
		AsForXml,
		AsObject,
		AsType,
		Columns,
	}

	internal enum ResumableIndexOptionType
	{
		Invalid,
		MaxDop,
		MaxDuration,
		Wait,
	}

	/// <summary>
	/// Singular and plural units are separate members, for example Day is 1 and Days is 2. A check
	/// for one value does not match its other form.
	/// </summary>
	internal enum RetentionPeriodUnitType
	{
		Invalid,
		Day,
		Days,
		Month,
		Months,
		Week,
		Weeks,
		Year,
		Years,
	}

	internal enum RetentionType
	{
		Invalid,
		Expression,
		Infinite,
	}

	internal enum RowRangeClauseType
	{
		Invalid,
		Range,
		Rows,
	}

	internal enum RowsetFunctionLimitedType
	{
		Invalid,
		OpenDataSource,
		OpenQuery,
		OpenRowset,
	}

	/// <summary>
	/// Same members and values as TableSampleType, so a numeric cast between the two maps Percent
	/// to Percent and Rows to Rows.
	/// </summary>
	internal enum SampleType
	{
		Invalid,
		Percent,
		Rows,
	}

	internal enum SchemaElementType
	{
		Invalid,
		Deny,
		Grant,
		Revoke,
		Table,
		View,
	}

	internal enum SchemaTransferType
	{
		Invalid,
		Object,
		Standard,
		Type,
		Xml,
	}

	internal enum ScopedConfigurationElevateType
	{
		Invalid,
		FailUnsupported,
		Off,
		WhenSupported,
	}

	internal enum ScopedConfigurationOptionType
	{
		Invalid,
		AcceleratedPlanForcing,
		AsyncStatsUpdateWaitAtLowPriority,
		BatchModeAdaptiveJoins,
		BatchModeMemoryGrantFeedback,
		BatchModeOnRowstore,
		DeferredCompilationTv,
		DopFeedback,
		ElevateOnline,
		ElevateResumable,
		ExecQueryStatsForScalarFunctions,
		GlobalTemporaryTableAutoDrop,
		IdentityCache,
		InterleavedExecutionTvf,
		IsolateSecurityPolicyCardinality,
		LastQueryPlanStats,
		LedgerDigestStorageEndpoint,
		LegacyCardinalityEstimation,
		LightweightQueryProfiling,
		MaxDop,
		MemoryGrantFeedbackPercentile,
		MemoryGrantFeedbackPersistence,
		OptimizedPlanForcing,
		OptimizeForAdHocWorkloads,
		ParameterSensitivePlanOptimization,
		ParameterSniffing,
		PausedResumableIndexAbortDurationMinutes,
		QueryOptimizerHotfixes,
		RowModeMemoryGrantFeedback,
		TsqlScalarUdfInlining,
		VerboseTruncationWarnings,
		XtpProcedureExecutionStatistics,
		XtpQueryExecutionStatistics,
	}

	internal enum SecurableClassType
	{
		Invalid,
		ApplicationRole,
		Assembly,
		AsymmetricKey,
		AvailabilityGroup,
		Certificate,
		Contract,
		Database,
		DatabaseRole,
		Endpoint,
		FulltextCatalog,
		FulltextStoplist,
		Login,
		MessageType,
		Object,
		Procedure,
		RemoteServiceBinding,
		Role,
		Route,
		Schema,
		SearchPropertyList,
		ServerRole,
		Service,
		SymmetricKey,
		Type,
		User,
		View,
		XmlSchemaCollection,
	}

	/// <summary>
	/// Has no Invalid member. None is 0, so the default rank is None, and ranks rise in order up to
	/// Critical at 4, so integer comparison follows severity.
	/// </summary>
	internal enum SensitivityOptionRankType
	{
		None,
		Low,
		Medium,
		High,
		Critical,
	}

	/// <summary>
	/// Has no Invalid member, so default(SensitivityOptionType) is InformationType, and an unset
	/// field cannot be told apart from an explicit InformationType.
	/// </summary>
	internal enum SensitivityOptionType
	{
		InformationType,
		InformationTypeId,
		Label,
		LabelId,
		Rank,
	}

	internal enum SequenceItemType
	{
		Invalid,
		Cache,
		Cycle,
		Increment,
		MaxValue,
		MinValue,
		NoCache,
		NoCycle,
		NoMaxValue,
		NoMinValue,
		Restart,
		StartWith,
	}

	internal enum SetIndexOptionType
	{
		Invalid,
		AllowPageLocks,
		AllowRowLocks,
		CompressionDelay,
		IgnoreDupKey,
		OptimizeForSequentialKey,
		StatisticsNoRecompute,
	}

	/// <summary>
	/// NoExec and ParseOnly also appear in SetType with other values (16 and 17 here, 12 and 15
	/// there). The two enums label different levels of a SET statement and are not interchangeable
	/// by number.
	/// </summary>
	internal enum SetOnOffItemType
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

	internal enum SetOptionSpecType
	{
		Invalid,
		AutomatedBackupPreference,
		DbFailover,
		DtcSupport,
		FailureConditionLevel,
		HealthCheckTimeout,
		RequiredSynchronizedSecondariesToCommit,
		SecondaryRole,
	}

	internal enum SetType
	{
		Invalid,
		ContextInfo,
		DateFirst,
		DateFormat,
		DeadlockPriority,
		FipsFlagger,
		IdentityInsert,
		Language,
		LocalVarMutatorMethod,
		LocalVarOperation,
		LocalVarPropertyAssignment,
		LockTimeout,
		NoExec,
		Offsets,
		OnOffItems,
		ParseOnly,
		QueryGovernorCostLimit,
		ResultSetCaching,
		RowCount,
		StatisticsIo,
		StatisticsProfile,
		StatisticsTime,
		StatisticsXml,
		TextSize,
		TransactionIsolationLevel,
	}

	/// <summary>
	/// Holds a subset of the names in RebuildOptionType, but DataCompression is 1 here and 3 there,
	/// so conversion between them has to go by name.
	/// </summary>
	internal enum SinglePartitionRebuildOptionType
	{
		Invalid,
		DataCompression,
		Maxdop,
		MaxDuration,
		Online,
		Resumable,
		SortInTempdb,
		XmlCompression,
	}

	/// <summary>
	/// Internal and stops at MB. It spells kilobytes KB, while the public SizeUnit spells them kB.
	/// </summary>
	internal enum SizeSpecType
	{
		Invalid,
		GB,
		KB,
		MB,
	}

	/// <summary>
	/// Public, unlike most enums here. GB, kB and MB share values 1 to 3 with SizeSpecType, so a
	/// cast from SizeSpecType keeps the unit. TB at 4 has no counterpart, and a case-sensitive
	/// Enum.Parse of "KB" does not find kB.
	/// </summary>
	public enum SizeUnit
	{
		Invalid,
		GB,
		kB,
		MB,
		TB,
	}

	internal enum StatisticsOptionType
	{
		Invalid,
		AutoDrop,
		FullScan,
		Incremental,
		MaxDop,
		NoRecompute,
		PageCount,
		RowCount,
		Sample,
		StatsStream,
	}

	internal enum SymmetricKeyOptionType
	{
		Invalid,
		Algorithm,
		IdentityValue,
		KeySource,
		ProviderKeyName,
	}

	internal enum SystemTimeType
	{
		Invalid,
		All,
		AsOf,
		Between,
		ContainedIn,
		FromTo,
	}

	internal enum TableConstraintType
	{
		Invalid,
		Check,
		ForeignKey,
		PrimaryKey,
		UniqueKey,
	}

	/// <summary>
	/// Differs from TableHintType: it adds IgnoreConstraints, IgnoreTriggers, KeepDefaults and
	/// KeepIdentity and omits the seek, scan and index hints. For example, TableHintType.NoLock is
	/// 7, and casting 7 to this enum gives NoExpand, since NoLock is 8 here.
	/// </summary>
	internal enum TableHintLimitedType
	{
		Invalid,
		FastFirstRow,
		HoldLock,
		IgnoreConstraints,
		IgnoreTriggers,
		KeepDefaults,
		KeepIdentity,
		NoExpand,
		NoLock,
		NoWait,
		PagLock,
		ReadCommitted,
		ReadCommittedLock,
		ReadPast,
		RepeatableRead,
		RowLock,
		Serializable,
		Snapshot,
		TabLock,
		TabLockX,
		UpdLock,
		XLock,
	}

	internal enum TableHintType
	{
		Invalid,
		FastFirstRow,
		ForceScan,
		ForceSeek,
		HoldLock,
		Index,
		NoExpand,
		NoLock,
		NoWait,
		PagLock,
		ReadCommitted,
		ReadCommittedLock,
		ReadPast,
		ReadUncommitted,
		RepeatableRead,
		RowLock,
		Serializable,
		Snapshot,
		SpatialWindowMaxCells,
		TabLock,
		TabLockX,
		UpdLock,
		XLock,
	}

	internal enum TableIndexLocationType
	{
		Invalid,
		Default,
		Filegroup,
		Partition,
	}

	/// <summary>
	/// ColumnName is last at 8, outside the alphabetical order of the other members. Keeping it
	/// there leaves the earlier values unchanged.
	/// </summary>
	internal enum TableItemType
	{
		Invalid,
		AlterColumn,
		ColumnDefinition,
		ColumnSet,
		Computed,
		Constraint,
		Index,
		PeriodForSystemTime,
		ColumnName,
	}

	/// <summary>
	/// Public, unlike the neighbouring join enums. The members label join algorithm and
	/// distribution hints, and Invalid stays 0.
	/// </summary>
	public enum TableJoinHintType
	{
		Invalid,
		Hash,
		Loop,
		Merge,
		Redistribute,
		Reduce,
		Remote,
		Replicate,
	}

	/// <summary>
	/// None at 6 is distinct from Invalid at 0, which separates a table source with no join from
	/// one whose join kind was never set.
	/// </summary>
	internal enum TableJoinType
	{
		Invalid,
		CrossApply,
		CrossJoin,
		FullOuterJoin,
		InnerJoin,
		LeftOuterJoin,
		None,
		OuterApply,
		RightOuterJoin,
	}

	/// <summary>
	/// Overlaps TableSourceType by name but not by value: TableNameAlias is 8 here and 12 there.
	/// </summary>
	internal enum TableReferenceType
	{
		Invalid,
		DerivedTable,
		FullTextSearch,
		Function,
		JoinedTable,
		OpenXml,
		Parenthesized,
		Pivot,
		TableNameAlias,
		TableValues,
		Unpivot,
		Variable,
	}

	internal enum TableSampleType
	{
		Invalid,
		Percent,
		Rows,
	}

	/// <summary>
	/// Holds more source kinds than TableReferenceType, including OpenJson, StringSplit,
	/// GenerateSeries and Predict. Positions therefore drift after DerivedTable, so only Invalid,
	/// DerivedTable and JoinedTable share numbers with the other enum.
	/// </summary>
	internal enum TableSourceType
	{
		Invalid,
		DerivedTable,
		FullTextSearchFunction,
		GenerateSeries,
		JoinedTable,
		OpenJson,
		OpenXml,
		ParenthesizedJoinedTable,
		Pivot,
		Predict,
		Rowset,
		StringSplit,
		TableNameAlias,
		Unpivot,
		UserDefinedFunction,
		Variable,
		VariableFunctionCall,
	}
}
