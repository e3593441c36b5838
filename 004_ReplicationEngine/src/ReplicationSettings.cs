/*
 * Wraps a ReplicationOptions set and keeps its options consistent with the project type and the
 * target database. After Attach, every property change on the options runs RaisePropertyChanged.
 * It first applies type-specific value rules, then RefreshOptions recomputes visibility, enabled
 * flags and dependent values in that order, and last it records whether the changed option now
 * differs from the value captured when tracking began. Attach must run before the refresh methods,
 * since they dereference _target and _allDatabases, and Detach undoes its subscriptions. Values
 * can also be loaded from key/value pairs or from an XML node, and an implicit conversion turns
 * the mail options into MailerSettings.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml;

using Meta;
using Meta.Interfaces;

using ReplicationEngine.Options;

using MetaAdapter.Base.Import;

using Util;
using Util.Email;
using Util.Extensions;
using Util.Options.Model;
using Helper = Util.Helper;

public partial class ReplicationSettings
{
	/// <summary>
	/// Owns the option set that every getter and setter below goes through; it is created once in
	/// the constructor and never replaced.
	/// </summary>
	private readonly ReplicationOptions _optionHandler;

	/// <summary>
	/// Every database of the project, read by UpdateEngineDependentOptions to enable options that
	/// any one of them supports. Null until Attach.
	/// </summary>
	private IDatabase[] _allDatabases;

	/// <summary>
	/// Target whose engine type and Supports flags drive enabled states and initial values. Null
	/// until Attach; ApplyInitialState checks for that, but the refresh methods do not.
	/// </summary>
	private IDatabase _target;

	/// <summary>
	/// Per option, the first item is the ValueString seen when tracking began. The second is the
	/// current ValueString when it differs from that start value, or null when it matches. The map
	/// is null before Attach, and RaisePropertyChanged then records nothing.
	/// </summary>
	private Dictionary<Option, (string?, string?)>? _linkedOptionsValues = null;

	/// <summary>
	/// The project type given here is the starting value of the options; FullConversion when
	/// omitted.
	/// </summary>
	public ReplicationSettings(ReplicationProjectType type = ReplicationProjectType.Conversion)
	{
		_optionHandler = new ReplicationOptions(type);
	}

	public ReplicationOptions Options => _optionHandler;

	/// <summary>
	/// Sets defaults for a new project. Conversion types recreate tables and turn on the options
	/// behind SetIndexesEnabled and SetForeignKeysEnabled; other types expect existing tables and
	/// turn both off.
	/// </summary>
	public void ApplyInitialState()
	{
		bool hasConversion = GetProjectType().HasConversion();

		SetTableCreation(hasConversion ? TableCreation.Recreate : TableCreation.ExpectExisting);

		SetIndexesEnabled(hasConversion);

		SetForeignKeysEnabled(hasConversion);

		// Engine adjustments are skipped while no target is attached, so a call before Attach
		// applies only the type-based defaults.
		if (_target != null)
		{
			EngineType targetType = _target.Engine.Type;

			if (targetType.IsFabricEngine())
			{
				SetCasingMode(CasingMode.Uppercase);
			}

			if (targetType == EngineType.Synapse)
			{
				SetTableIndexing(TableIndexing.ClusteredColumnstoreIndex);
			}

			// For these two engines the option behind SetSlicedIngest is turned off; other engines
			// that pass IsFabricEngine get only the casing change above.
			if (targetType is EngineType.FabricLakehouse or EngineType.FabricWarehouse)
			{
				SetSlicedIngest(false);
			}
		}
	}

	/// <summary>
	/// Order matters here. RefreshOptions runs before RaisePropertyChanged is subscribed, so
	/// changes it makes do not pass through the change handler. The snapshot is taken last, so its
	/// start values already reflect the refresh. A null explicitUpdate is simply not subscribed.
	/// </summary>
	public void Attach(IDatabase[] allDatabases, IDatabase target, PropertyChangedEventHandler explicitUpdate)
	{
		_allDatabases = allDatabases;

		_target = target;

		RefreshOptions();

		Options.PropertyChanged += RaisePropertyChanged;

		Options.StartTracking();

		if (explicitUpdate != null)
		{
			Options.PropertyChanged += explicitUpdate;
		}

		_linkedOptionsValues = CaptureOptionSnapshot(Options);
	}

	/// <summary>
	/// The same explicitUpdate delegate given to Attach must be passed for it to be removed. The
	/// snapshot in _linkedOptionsValues is kept, and a later Attach replaces it.
	/// </summary>
	public void Detach(PropertyChangedEventHandler explicitUpdate)
	{
		Options.PropertyChanged -= RaisePropertyChanged;

		Options.StopTracking();

		if (explicitUpdate != null)
		{
			Options.PropertyChanged -= explicitUpdate;
		}
	}

	/// <summary>
	/// ApplyDependencyRules reads the Visible and Enabled flags that the two calls before it set.
	/// Running it first would gate values on stale flags.
	/// </summary>
	private void RefreshOptions()
	{
		UpdateVisibility();

		UpdateEngineDependentOptions();

		ApplyDependencyRules();
	}

	/// <summary>
	/// Sets only Enabled flags, from the target's capabilities and the current table creation mode.
	/// allowRecreating is read once at the start. For example, with ExpectExisting the options
	/// behind GetEmitKeys, GetNullability and GetEmitIndexes are disabled whatever the engine
	/// supports.
	/// </summary>
	protected virtual void UpdateEngineDependentOptions()
	{
		var engineType = _target.Engine.Type;

		bool allowRecreating = GetTableCreation() == TableCreation.Recreate;

		// FabricLakehouse locks table creation and data copying; for full conversions,
		// ApplyDependencyRules then forces their values.
		if (engineType == EngineType.FabricLakehouse)
		{
			Options.GetTableCreation().Enabled = false;

			Options.GetDataCopying().Enabled = false;
		}

		Options.GetForeignKeys().Enabled = _target.SupportsIndexes;

		Options.GetIdentity().Enabled = _target.SupportsForeignKeys;

		Options.GetDistributionPolicy().Enabled = _target.SupportsDistribution && allowRecreating;

		// Enabled when at least one attached database supports partitions or runs on Redshift; an
		// empty array leaves it disabled.
		Options.GetRetryOnFailure().Enabled = _allDatabases.Any(database => database.SupportsPartitions || database.Engine.Type == EngineType.RedShift);

		Options.GetTriggers().Enabled = _target.SupportsPartitions && allowRecreating;

		// When an importer exists for the engine, the flag is cleared only if it cannot ingest per
		// slice, and is otherwise left as it was. Without an importer, it is enabled for every
		// engine except JDBCDestination.
		if (IDataImporter.TryNewImporter(engineType, out IDataImporter? importer))
		{
			if (!importer.CanIngestPerSlice(_target))
			{
				Options.GetQuoteNames().Enabled = false;
			}
		}
		else
		{
			Options.GetQuoteNames().Enabled = engineType != EngineType.JDBCDestination;
		}

		Options.GetEmitKeys().Enabled = allowRecreating;

		Options.GetNullability().Enabled = allowRecreating;

		Options.GetEmitIndexes().Enabled = allowRecreating;

		Options.GetVerbose().Enabled = allowRecreating && _target.SupportsUserDataTypes;

		Options.GetDebugMode().Enabled = allowRecreating && _target.SupportsComputedColumns;

		// Enabled if any database in the list, or the target, is an IParsingDatabase.
		Options.GetIncludeNullable().Enabled = _allDatabases.Any(database => database is IParsingDatabase) || _target is IParsingDatabase;

		Options.GetLogToFile().Enabled = _target.SupportsSingleInserts;
	}

	/// <summary>
	/// Shows or hides sections and single options from the project type alone. The one exception is
	/// the batch size option, which also needs a target with ingestion.
	/// </summary>
	protected virtual void UpdateVisibility()
	{
		var type = GetProjectType();
		var hasConversion = type.HasConversion();
		var hasReplication = type.HasReplication();

		Options.TransferSection.Visible = hasConversion;
		Options.ValidationSection.Visible = hasConversion;
		Options.IndexSection.Visible = hasReplication;
		Options.FilterSection.Visible = hasReplication;

		// Every type except Custom counts here. So the target prefix option is shown only for
		// Custom projects, and the eight options below only for the other types.
		var hasLdw = type != ReplicationProjectType.Custom;

		Options.GetTargetPrefix().Visible = !hasLdw;

		Options.GetViews().Visible = hasLdw;
		Options.GetProcedures().Visible = hasLdw;
		Options.GetFunctions().Visible = hasLdw;
		Options.GetCopyRows().Visible = hasLdw;
		Options.GetCopyComments().Visible = hasLdw;
		Options.GetCopyDefaults().Visible = hasLdw;
		Options.GetSkipEmpty().Visible = hasLdw;
		Options.GetUseSchemaPrefix().Visible = hasLdw;

		// Needs both a conversion type and a target with ingestion; while hidden,
		// ApplyDependencyRules resets the ingestion limit to 0.
		Options.GetBatchSize().Visible = hasConversion && _target.HasIngestion;

		Options.GetMinRows().Visible = hasConversion;

		Options.GetEmitKeys().Visible = hasConversion;
		Options.GetNullability().Visible = hasConversion;
		Options.GetEmitIndexes().Visible = hasConversion;
		Options.GetVerbose().Visible = hasConversion;
		Options.GetDebugMode().Visible = hasConversion;
		Options.GetCleanupNotes().Visible = hasConversion;
		Options.GetRunNotes().Visible = hasConversion;
	}

	/// <summary>
	/// Each rule ANDs a current value with the Enabled flag of its controlling option. A disabled
	/// control therefore forces the value off but never turns it on. For example, with triggers
	/// disabled, SetPartitionsEnabled receives false even if the value was true.
	/// </summary>
	protected virtual void ApplyDependencyRules()
	{
		// FabricLakehouse full conversions always recreate tables and copy everything;
		// UpdateEngineDependentOptions disables both options for that engine.
		if (_target.Engine.Type == EngineType.FabricLakehouse && GetProjectType() == ReplicationProjectType.Conversion)
		{
			SetTableCreation(TableCreation.Recreate);

			SetDataCopying(DataCopying.Everything);
		}

		SetIndexesEnabled(GetIndexesEnabled() && Options.GetForeignKeys().Enabled);

		SetForeignKeysEnabled(GetForeignKeysEnabled() && Options.GetIdentity().Enabled);

		SetPartitionsEnabled(GetPartitionsEnabled() && Options.GetTriggers().Enabled);

		// The ingestion limit is kept only while its option is both enabled and visible; otherwise
		// it is reset to 0.
		SetIngestionLimit(Options.GetBatchSize().Enabled && Options.GetBatchSize().Visible ? GetIngestionLimit() : 0);

		SetPartitionedIngest(GetPartitionedIngest() && Options.GetRetryOnFailure().Enabled);

		SetSlicedIngest(GetSlicedIngest() && Options.GetQuoteNames().Enabled);

		SetUserDataTypesEnabled(GetUserDataTypesEnabled() && Options.GetVerbose().Enabled);

		SetComputedColumnsEnabled(GetComputedColumnsEnabled() && Options.GetDebugMode().Enabled);

		SetPerSliceIngest(GetPerSliceIngest() && Options.GetIncludeNullable().Enabled);

		SetMailerEnabled(GetMailerEnabled() && Options.GetLogToFile().Enabled);
	}

	/// <summary>
	/// Returns a new map from every option in OptionList to its current ValueString, with no
	/// changed value yet.
	/// </summary>
	public static Dictionary<Option, (string?, string?)> CaptureOptionSnapshot(ReplicationOptions optionHandler)
	{
		Dictionary<Option, (string?, string?)> values = [];

		foreach (var option in optionHandler.OptionList)
		{
			values.Add(option, (option.ValueString, null));
		}

		return values;
	}

	private static Option[] GetGenericOptions(ReplicationOptions optionHandler) =>
		[
			optionHandler.GetTableCreation(),
			optionHandler.GetDataCopying(),
			optionHandler.GetDataValidation(),
			optionHandler.GetTargetPrefix(),
			optionHandler.GetConnectionLabel(),
			optionHandler.GetCasingMode(),
			optionHandler.GetEmitKeys(),
			optionHandler.GetIncludeNullable(),
			optionHandler.GetVerbose(),
			optionHandler.GetDebugMode(),
			optionHandler.GetTriggers(),
			optionHandler.GetCommandTimeout(),
			optionHandler.GetTableIndexing(),
			optionHandler.GetPreScript(),
			optionHandler.GetPostScript(),
			optionHandler.GetSetupNotes(),
			optionHandler.GetCleanupNotes(),
			optionHandler.GetRunNotes()
		];

	/// <summary>
	/// Handles every property change after Attach, with the changed Option as sender. Only the
	/// first matching branch runs. RefreshOptions then reapplies the visibility, enabled and
	/// dependency rules to whatever the branch set, and last the change is recorded against its
	/// start value.
	/// </summary>
	private void RaisePropertyChanged(object? sender, PropertyChangedEventArgs eventArgs)
	{
		if (Options.GetProjectType().Equals(sender))
		{
			switch (GetProjectType())
			{
				// Full conversion recreates tables and sets the option behind SetCreateTables. It
				// also sets both values behind SetIndexesEnabled and SetForeignKeysEnabled to
				// whether the option behind GetForeignKeys is enabled.
				case ReplicationProjectType.Conversion:

					SetTableCreation(TableCreation.Recreate);

					SetIndexesEnabled(Options.GetForeignKeys().Enabled);

					SetForeignKeysEnabled(Options.GetForeignKeys().Enabled);

					SetCreateTables(true);

					break;

				// Replication and Custom expect existing tables and clear both of those values
				// plus the option behind SetMailerCertCheck; any other project type changes
				// nothing here.
				case ReplicationProjectType.Replication or ReplicationProjectType.Custom:

					SetTableCreation(TableCreation.ExpectExisting);

					SetIndexesEnabled(false);

					SetForeignKeysEnabled(false);

					SetMailerCertCheck(false);

					break;
			}
		}
		else if (Options.GetTableCreation().Equals(sender))
		{
			// Recreate combined with any copy mode except Append turns both values on; otherwise
			// both are turned off. When recreating, Delta is replaced by Everything.
			bool recreateTables = GetTableCreation() == TableCreation.Recreate;

			SetIndexesEnabled(recreateTables && GetDataCopying() != DataCopying.Append);

			SetForeignKeysEnabled(recreateTables && GetDataCopying() != DataCopying.Append);

			if (recreateTables && GetDataCopying() == DataCopying.Delta)
			{
				SetDataCopying(DataCopying.Everything);
			}
		}
		else if (Options.GetDataCopying().Equals(sender) && GetDataCopying() is DataCopying.Append or DataCopying.Delta)
		{
			// For Append or Delta, both values are cleared and table creation becomes
			// ExpectExisting; other copy modes change nothing before the refresh.
			SetIndexesEnabled(false);

			SetForeignKeysEnabled(false);

			SetTableCreation(TableCreation.ExpectExisting);
		}
		else if (Options.GetCancelButton().Equals(sender))
		{
			// A change to the option behind GetCancelButton clears all six staging and archive
			// values to null.
			SetStagingSchema(null);

			SetStagingPath(null);

			SetArchiveName(null);

			SetArchivePath(null);

			SetStagingTable(null);

			SetArchiveSuffix(null);
		}
		else if (Options.GetRunButton().Equals(sender))
		{
			// The six values are built from the ValueString of the option behind GetRunButton.
			// When HasContent is true, a resource string is appended to it first; otherwise the
			// prefix is used unchanged. Each value is then that prefix plus its own resource
			// string.
			var optionLocation = Options.GetRunButton().ValueString;

			optionLocation = optionLocation.HasContent() ? optionLocation + ResourceStrings.GetString(-1948790887) : optionLocation;

			SetStagingSchema(optionLocation + ResourceStrings.GetString(-1948790895));

			SetStagingPath(optionLocation + ResourceStrings.GetString(-1948790910));

			SetArchiveName(optionLocation + ResourceStrings.GetString(-1948790867));

			SetArchivePath(optionLocation + ResourceStrings.GetString(-1948790955));

			SetArchiveSuffix(optionLocation + ResourceStrings.GetString(-1948790975));

			SetStagingTable(optionLocation + ResourceStrings.GetString(-1948790925));
		}

		// Runs for every sender, including options that no branch above handles.
		RefreshOptions();

		// A sender that is not an Option throws InvalidCastException here.
		var changedOption = (Option)sender!;

		// Options missing from the snapshot are not recorded, and neither is anything while the
		// snapshot is null. Example: with start value A, a change to B stores B, and a change back
		// to A stores null.
		if (_linkedOptionsValues?.TryGetValue(changedOption, out var startValues) ?? false)
		{
			var currentValue = changedOption.ValueString;

			startValues.Item2 = startValues.Item1 == currentValue ? null : currentValue;

			_linkedOptionsValues[changedOption] = startValues;
		}
	}

	/// <summary>
	/// Checks this instance's tracked options through HasOptionChanged.
	/// </summary>
	public bool HasTrackedOptionChanges()
	{
		return Options.HasOptionChanged(GetGenericOptions(Options));
	}

	/// <summary>
	/// True only when this instance's table creation option changed and table creation is now
	/// ExpectExisting; a change to Recreate gives false.
	/// </summary>
	public bool HasTableCreationChanged()
	{
		return Options.HasOptionChanged(Options.GetTableCreation()) && GetTableCreation() == TableCreation.ExpectExisting;
	}

	/// <summary>
	/// Assigns each pair's value through ValueString to the option found by its key. Unknown keys
	/// are logged and skipped, and a repeated key ends with its last value.
	/// </summary>
	public static void LoadOptionData(ReplicationSettings settings, OptionData[] values)
	{
		foreach (var (key, value) in values)
		{
			var option = settings.Options.FindOption(key);

			if (option is not null)
			{
				option.ValueString = value;
			}
			else
			{
				Helper.DebugLog($"Attempt to set value on unknow option '{key}'.");
			}
		}
	}

	/// <summary>
	/// Reads nothing unless the node's boolean attribute is true. Each child is matched by element
	/// name against resource strings. Unmatched children are ignored, and a repeated child
	/// overwrites the earlier value.
	/// </summary>
	public void LoadFromXml(XmlNode node)
	{
		if (!node.BoolAttribute(ResourceStrings.GetString(-1948803427)))
		{
			return;
		}

		foreach (XmlNode subNode in node.ChildNodes)
		{
			string name = subNode.Name;

			if (name == ResourceStrings.GetString(-1948791608))
			{
				Options.GetTableCreation().Value = subNode.AsBool() ? TableCreation.Recreate : TableCreation.ExpectExisting;
			}
			else if (name == ResourceStrings.GetString(-1948791564))
			{
				// One copy mode maps to None. Another aborts the whole load with an exception,
				// leaving values from earlier children in place. Any other text maps to
				// Everything.
				string copyMode = subNode.InnerText;

				if (copyMode == ResourceStrings.GetString(-1948791330))
				{
					Options.GetDataCopying().Value = DataCopying.None;
				}
				else if (copyMode == ResourceStrings.GetString(-1948791344))
				{
					throw new Exception(ResourceStrings.GetString(-1948791355));
				}
				else
				{
					Options.GetDataCopying().Value = DataCopying.Everything;
				}
			}
			else if (name == ResourceStrings.GetString(-1948790996))
			{
				Options.GetConnectionLabel().Value = subNode.InnerText;
			}
			else if (name == ResourceStrings.GetString(-1948791585))
			{
				// Two casing texts map to Uppercase and Lowercase; any other text gives Unchanged.
				string casing = subNode.InnerText;

				if (casing == ResourceStrings.GetString(-1948791746))
				{
					Options.GetCasingMode().Value = CasingMode.Uppercase;
				}
				else if (casing == ResourceStrings.GetString(-1948791762))
				{
					Options.GetCasingMode().Value = CasingMode.Lowercase;
				}
				else
				{
					Options.GetCasingMode().Value = CasingMode.Unchanged;
				}
			}
			else if (name == ResourceStrings.GetString(-1948791584))
			{
				Options.GetForeignKeys().Value = subNode.AsBool();
			}
			else if (name == ResourceStrings.GetString(-1948791667))
			{
				Options.GetIdentity().Value = subNode.AsBool();
			}
			else if (name == ResourceStrings.GetString(-1948791626))
			{
				Options.GetCertificateFile().Value = subNode.InnerText;
			}
			else if (name == ResourceStrings.GetString(-1948791728))
			{
				Options.GetLogFile().Value = subNode.InnerText;
			}
			else if (name == ResourceStrings.GetString(-1948791695))
			{
				Options.GetKeyFile().Value = subNode.InnerText;
			}
			else if (name == ResourceStrings.GetString(-1948791788))
			{
				Options.GetReportFile().Value = subNode.InnerText;
			}
		}
	}

	/// <summary>
	/// Host, sender address and user fall back to empty strings when null; the remaining values are
	/// passed as read. Each argument comes from the option that its getter's accessor call returns.
	/// </summary>
	public static implicit operator MailerSettings(ReplicationSettings settings)
	{
		return new MailerSettings(
			settings.GetMailerHost() ?? string.Empty,
			settings.GetMailerFromAddress() ?? string.Empty,
			settings.GetMailerUser() ?? string.Empty,
			settings.GetMailerPort(),
			settings.GetMailerUseSsl(),
			settings.GetMailerPassword(),
			settings.GetMailerDomain())
		{
			FromName = settings.GetMailerFromName()
		};
	}

	/// <summary>
	/// Each getter and setter below reads or writes the Value of the option returned by the
	/// accessor it calls on Options. The wrapper's name and the accessor's name often differ, and
	/// the accessor decides which option is touched.
	/// </summary>
	public ReplicationProjectType GetProjectType() => Options.GetProjectType().Value;

	public void SetProjectType(ReplicationProjectType value) => Options.GetProjectType().Value = value;

	public TableCreation GetTableCreation() => Options.GetTableCreation().Value;

	public void SetTableCreation(TableCreation value) => Options.GetTableCreation().Value = value;

	public DataCopying GetDataCopying() => Options.GetDataCopying().Value;

	public void SetDataCopying(DataCopying value) => Options.GetDataCopying().Value = value;

	/// <summary>The telemetry's join type: how a run of this project type brings source rows to the target, which is its data copying.</summary>
	public string GetJoinType(ReplicationProjectType type) => GetDataCopying().ToEnumMember();

	public bool GetPreserveData() => Options.GetAutoCommit().Value;

	public void SetPreserveData(bool value) => Options.GetAutoCommit().Value = value;

	public DataValidation GetDataValidation() => Options.GetDataValidation().Value;

	public void SetDataValidation(DataValidation value) => Options.GetDataValidation().Value = value;

	public bool GetIndexesEnabled() => Options.GetForeignKeys().Value;

	public void SetIndexesEnabled(bool value) => Options.GetForeignKeys().Value = value;

	public bool GetForeignKeysEnabled() => Options.GetIdentity().Value;

	public void SetForeignKeysEnabled(bool value) => Options.GetIdentity().Value = value;

	public bool GetPartitionsEnabled() => Options.GetTriggers().Value;

	public void SetPartitionsEnabled(bool value) => Options.GetTriggers().Value = value;

	public bool GetTriggersEnabled() => Options.GetIndexes().Value;

	public void SetTriggersEnabled(bool value) => Options.GetIndexes().Value = value;

	public DistributionPolicy GetDistributionPolicy() => Options.GetDistributionPolicy().Value;

	public void SetDistributionPolicy(DistributionPolicy value) => Options.GetDistributionPolicy().Value = value;

	public TableIndexing GetTableIndexing() => Options.GetTableIndexing().Value;

	public void SetTableIndexing(TableIndexing value) => Options.GetTableIndexing().Value = value;

	public bool GetPrimaryKeyEnabled() => Options.GetViews().Value;

	public void SetPrimaryKeyEnabled(bool value) => Options.GetViews().Value = value;

	public bool GetUniqueKeysEnabled() => Options.GetProcedures().Value;

	public void SetUniqueKeysEnabled(bool value) => Options.GetProcedures().Value = value;

	public bool GetDefaultsEnabled() => Options.GetFunctions().Value;

	public void SetDefaultsEnabled(bool value) => Options.GetFunctions().Value = value;

	public string GetSchemaName() => Options.GetTargetFolder().Value;

	public void SetSchemaName(string value) => Options.GetTargetFolder().Value = value;

	public string GetTargetSchema() => Options.GetTargetPrefix().Value;

	public void SetTargetSchema(string value) => Options.GetTargetPrefix().Value = value;

	public bool GetIdentityEnabled() => Options.GetCopyRows().Value;

	public void SetIdentityEnabled(bool value) => Options.GetCopyRows().Value = value;

	public bool GetCollationEnabled() => Options.GetCopyComments().Value;

	public void SetCollationEnabled(bool value) => Options.GetCopyComments().Value = value;

	public bool GetCommentsEnabled() => Options.GetCopyDefaults().Value;

	public void SetCommentsEnabled(bool value) => Options.GetCopyDefaults().Value = value;

	public bool GetRowFilterEnabled() => Options.GetCopyTimestamps().Value;

	public void SetRowFilterEnabled(bool value) => Options.GetCopyTimestamps().Value = value;

	public bool GetSequencesEnabled() => Options.GetSkipEmpty().Value;

	public void SetSequencesEnabled(bool value) => Options.GetSkipEmpty().Value = value;

	public bool GetViewsEnabled() => Options.GetUseSchemaPrefix().Value;

	public void SetViewsEnabled(bool value) => Options.GetUseSchemaPrefix().Value = value;

	public bool GetProceduresEnabled() => Options.GetLowerCase().Value;

	public void SetProceduresEnabled(bool value) => Options.GetLowerCase().Value = value;

	public bool GetLogEnabled() => Options.GetTrimNames().Value;

	public void SetLogEnabled(bool value) => Options.GetTrimNames().Value = value;

	public int GetBatchSize() => Options.GetMaxNameLength().Value;

	public void SetBatchSize(int value) => Options.GetMaxNameLength().Value = value;

	public string GetFilterText() => Options.GetNamePrefix().Value;

	public void SetFilterText(string value) => Options.GetNamePrefix().Value = value;

	public int GetIngestionLimit() => Options.GetBatchSize().Value;

	public void SetIngestionLimit(int value) => Options.GetBatchSize().Value = value;

	public bool GetSlicedIngest() => Options.GetQuoteNames().Value;

	public void SetSlicedIngest(bool value) => Options.GetQuoteNames().Value = value;

	public int GetRetryCount() => Options.GetTimeoutSeconds().Value;

	public void SetRetryCount(int value) => Options.GetTimeoutSeconds().Value = value;

	public bool GetPartitionedIngest() => Options.GetRetryOnFailure().Value;

	public void SetPartitionedIngest(bool value) => Options.GetRetryOnFailure().Value = value;

	public int GetParallelism() => Options.GetMaxRows().Value;

	public void SetParallelism(int value) => Options.GetMaxRows().Value = value;

	public int GetMaxRows() => Options.GetMinRows().Value;

	public void SetMaxRows(int value) => Options.GetMinRows().Value = value;

	public string GetSourceFilter() => Options.GetDefaultSuffix().Value;

	public void SetSourceFilter(string value) => Options.GetDefaultSuffix().Value = value;

	public int GetTimeoutSeconds() => Options.GetRetryCount().Value;

	public void SetTimeoutSeconds(int value) => Options.GetRetryCount().Value = value;

	public int GetRetentionDays() => Options.GetParallelism().Value;

	public void SetRetentionDays(int value) => Options.GetParallelism().Value = value;

	public string GetTargetTable() => Options.GetHeaderNotes().Value;

	public void SetTargetTable(string value) => Options.GetHeaderNotes().Value = value;

	public string GetTargetDatabase() => Options.GetFooterNotes().Value;

	public void SetTargetDatabase(string value) => Options.GetFooterNotes().Value = value;

	public bool GetPerSliceIngest() => Options.GetIncludeNullable().Value;

	public void SetPerSliceIngest(bool value) => Options.GetIncludeNullable().Value = value;

	public string GetTempPath() => Options.GetOutputFolder().Value;

	public void SetTempPath(string value) => Options.GetOutputFolder().Value = value;

	public Nullability GetNullability() => Options.GetNullability().Value;

	public void SetNullability(Nullability value) => Options.GetNullability().Value = value;

	public bool GetIdentityInsert() => Options.GetEmitIndexes().Value;

	public void SetIdentityInsert(bool value) => Options.GetEmitIndexes().Value = value;

	public bool GetCreateTables() => Options.GetEmitKeys().Value;

	public void SetCreateTables(bool value) => Options.GetEmitKeys().Value = value;

	public bool GetUserDataTypesEnabled() => Options.GetVerbose().Value;

	public void SetUserDataTypesEnabled(bool value) => Options.GetVerbose().Value = value;

	public bool GetComputedColumnsEnabled() => Options.GetDebugMode().Value;

	public void SetComputedColumnsEnabled(bool value) => Options.GetDebugMode().Value = value;

	public int GetWorkerCount() => Options.GetCommandTimeout().Value;

	public void SetWorkerCount(int value) => Options.GetCommandTimeout().Value = value;

	public string GetObjectPrefix() => Options.GetConnectionLabel().Value;

	public void SetObjectPrefix(string value) => Options.GetConnectionLabel().Value = value;

	public CasingMode GetCasingMode() => Options.GetCasingMode().Value;

	public void SetCasingMode(CasingMode value) => Options.GetCasingMode().Value = value;

	public string GetObjectSuffix() => Options.GetPreScript().Value;

	public void SetObjectSuffix(string value) => Options.GetPreScript().Value = value;

	public string GetLogPath() => Options.GetPostScript().Value;

	public void SetLogPath(string value) => Options.GetPostScript().Value = value;

	public string GetLogName() => Options.GetSetupNotes().Value;

	public void SetLogName(string value) => Options.GetSetupNotes().Value = value;

	public string GetHostName() => Options.GetCleanupNotes().Value;

	public void SetHostName(string value) => Options.GetCleanupNotes().Value = value;

	public string GetUserName() => Options.GetRunNotes().Value;

	public void SetUserName(string value) => Options.GetRunNotes().Value = value;

	/// <summary>
	/// Unlike the typed pairs, these two use ValueString. Their options are the senders that
	/// RaisePropertyChanged checks to fill or clear the staging and archive values.
	/// </summary>
	public string GetBaseName() => Options.GetRunButton().ValueString;

	public void SetBaseName(string value) => Options.GetRunButton().ValueString = value;

	public string GetFallbackName() => Options.GetCancelButton().ValueString;

	public void SetFallbackName(string value) => Options.GetCancelButton().ValueString = value;

	public LogSavingStrategy GetLogSaving() => Options.GetLogSaving().Value;

	public void SetLogSaving(LogSavingStrategy value) => Options.GetLogSaving().Value = value;

	/// <summary>
	/// These six setters accept null so the cancel branch in RaisePropertyChanged can clear them.
	/// </summary>
	public string GetStagingTable() => Options.GetSourceFile().Value;

	public void SetStagingTable(string? value) => Options.GetSourceFile().Value = value;

	public string GetStagingSchema() => Options.GetTargetFile().Value;

	public void SetStagingSchema(string? value) => Options.GetTargetFile().Value = value;

	public string GetStagingPath() => Options.GetSchemaFile().Value;

	public void SetStagingPath(string? value) => Options.GetSchemaFile().Value = value;

	public string GetArchiveName() => Options.GetMappingFile().Value;

	public void SetArchiveName(string? value) => Options.GetMappingFile().Value = value;

	public string GetArchivePath() => Options.GetTemplateFile().Value;

	public void SetArchivePath(string? value) => Options.GetTemplateFile().Value = value;

	public string GetArchiveSuffix() => Options.GetLicenseFile().Value;

	public void SetArchiveSuffix(string? value) => Options.GetLicenseFile().Value = value;

	public bool GetVerboseLogging() => Options.GetOverwriteFiles().Value;

	public void SetVerboseLogging(bool value) => Options.GetOverwriteFiles().Value = value;

	public string GetPreScript() => Options.GetCertificateFile().Value;

	public void SetPreScript(string value) => Options.GetCertificateFile().Value = value;

	public string GetPostScript() => Options.GetKeyFile().Value;

	public void SetPostScript(string value) => Options.GetKeyFile().Value = value;

	public string GetErrorScript() => Options.GetConfigFile().Value;

	public void SetErrorScript(string value) => Options.GetConfigFile().Value = value;

	public string GetNotifyAddress() => Options.GetLogFile().Value;

	public void SetNotifyAddress(string value) => Options.GetLogFile().Value = value;

	public string GetNotifySubject() => Options.GetReportFile().Value;

	public void SetNotifySubject(string value) => Options.GetReportFile().Value = value;

	public string GetNotifyBody() => Options.GetArchiveFile().Value;

	public void SetNotifyBody(string value) => Options.GetArchiveFile().Value = value;

	/// <summary>
	/// True when either of the two notification options has content.
	/// </summary>
	public bool HasNotificationTargets() => GetNotifyAddress().HasContent() || GetNotifySubject().HasContent();

	public bool HasNotifyBodyContent() => GetNotifyBody().HasContent();

	public bool HasPrePostScripts() => GetPreScript().HasContent() || GetPostScript().HasContent();

	public bool HasErrorScript() => GetErrorScript().HasContent();

	public MailerBehavior GetMailerBehavior() => Options.GetMailerBehavior().Value;

	public void SetMailerBehavior(MailerBehavior value) => Options.GetMailerBehavior().Value = value;

	public string GetMailerHost() => Options.GetSmtpHost().Value;

	public void SetMailerHost(string value) => Options.GetSmtpHost().Value = value;

	public string GetMailerUser() => Options.GetSmtpUser().Value;

	public void SetMailerUser(string value) => Options.GetSmtpUser().Value = value;

	public int GetMailerPort() => Options.GetSmtpPort().Value;

	public void SetMailerPort(int value) => Options.GetSmtpPort().Value = value;

	public string GetMailerPassword() => Options.GetSenderAddress().Value;

	public void SetMailerPassword(string value) => Options.GetSenderAddress().Value = value;

	public string GetMailerDomain() => Options.GetSmtpPassword().Value;

	public void SetMailerDomain(string value) => Options.GetSmtpPassword().Value = value;

	public bool GetMailerUseSsl() => Options.GetUseSsl().Value;

	public void SetMailerUseSsl(bool value) => Options.GetUseSsl().Value = value;

	public string GetMailerFromAddress() => Options.GetRecipient().Value;

	public void SetMailerFromAddress(string value) => Options.GetRecipient().Value = value;

	public string GetMailerFromName() => Options.GetCcRecipient().Value;

	public void SetMailerFromName(string value) => Options.GetCcRecipient().Value = value;

	public bool GetMailerNotify() => Options.GetVerboseLogging().Value;

	public void SetMailerNotify(bool value) => Options.GetVerboseLogging().Value = value;

	public bool GetMailerCertCheck() => Options.GetLogToConsole().Value;

	public void SetMailerCertCheck(bool value) => Options.GetLogToConsole().Value = value;

	/// <summary>
	/// ApplyDependencyRules forces this value off while the option behind GetLogToFile is disabled.
	/// UpdateEngineDependentOptions disables that option for targets without single inserts.
	/// </summary>
	public bool GetMailerEnabled() => Options.GetLogToFile().Value;

	public void SetMailerEnabled(bool value) => Options.GetLogToFile().Value = value;

	/// <summary>
	/// When a full conversion is required, the option behind SetLogEnabled is cleared and disabled.
	/// The option behind SetBatchSize is capped by a positive startingValue and otherwise set to
	/// int.MaxValue. Example: a current value of 500 with startingValue 200 gives 200, while a null
	/// or 0 startingValue gives int.MaxValue whatever the current value is.
	/// </summary>
	public void ApplyRowLimit(bool fullConversionRequired, int? startingValue)
	{
		if (fullConversionRequired)
		{
			SetLogEnabled(false);

			Options.GetTrimNames().Enabled = false;
		}

		var conquerParallelMax = startingValue ?? 0;

		SetBatchSize(0 < conquerParallelMax ? Math.Min(GetBatchSize(), startingValue!.Value) : int.MaxValue);
	}
}
