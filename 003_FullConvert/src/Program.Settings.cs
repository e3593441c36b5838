/*
 * Exposes the model options as typed properties and getter/setter pairs, checks tracked changes,
 * applies saved key/value settings, reads an older XML layout and converts the mail options into
 * MailerSettings. Each accessor only passes values through to the single option named in its body.
 * The sync and change handlers use these accessors to keep related values consistent.
 */
using System;
using System.Linq;
using System.Xml;
using Meta;
using ReplicationEngine.Options;
using Util;
using Util.Email;
using Util.Extensions;
using Util.Options.Model;
using Helper = Util.Helper;

public partial class ReplicationOptionsViewModel {
	/// <summary>
	/// Relies on _binding, which stays null until CaptureOriginalValues has run at least once.
	/// </summary>
	public bool HasTrackedChanges() {
		return Model.HasOptionChanged(_binding);
	}

	/// <summary>
	/// True only when HasOptionChanged reports the table-creation option and tables are now
	/// expected to exist.
	/// </summary>
	public bool HasTableCreationChanged() {
		return Model.HasOptionChanged(_globalBinding) && TableCreation==TableCreation.ExpectExisting;
	}

	/// <summary>
	/// Settings are applied in array order, so for a repeated key the last value wins. Keys with no
	/// matching option are written to the debug log and skipped instead of stopping the load.
	/// </summary>
	public static void ApplyOptionData(ReplicationOptionsViewModel prg,OptionData[] settings) {
		foreach(var (key,text) in settings) {
			var propertyKey=key;
			var valueFromSave=text;
			var option=prg.Model.FindOption(propertyKey);
			if(option!=null) {
				option.ValueString=valueFromSave;
			} else {
				Helper.DebugLog(StringResources.GetString(-1029296561)+propertyKey+StringResources.GetString(-1029266750),null,null);
			}
		}
	}

	public void LoadFromXml(XmlNode node) {
		// Nothing is read unless the node's flag attribute is true. Child elements whose names
		// match none of the resource strings are ignored.
		if(!node.BoolAttribute(StringResources.GetString(-1029262312))) return;
		foreach(XmlNode prop in node.ChildNodes) {
			var name=prop.Name;
			if(name==StringResources.GetString(-1029296484)) {
				Model.ConnectionTagOption().Value=prop.InnerText;
			} else if(name==StringResources.GetString(-1029296503)) {
				var casing=prop.InnerText;
				// Two recognised texts map to PascalCase and SnakeCase; any other text falls back
				// to Unchanged.
				if(casing==StringResources.GetString(-1029297810)) {
					Model.NamingCaseOption().Value=CasingMode.PascalCase;
				} else if(casing==StringResources.GetString(-1029297762)) {
					Model.NamingCaseOption().Value=CasingMode.SnakeCase;
				} else {
					Model.NamingCaseOption().Value=CasingMode.Unchanged;
				}
			} else if(name==StringResources.GetString(-1029296456)) {
				// A true value means tables are recreated; false means existing tables are
				// expected.
				TableCreation=prop.AsBool()?TableCreation.Recreate:TableCreation.ExpectExisting;
			} else if(name==StringResources.GetString(-1029296432)) {
				CreateIndexes=prop.AsBool();
			} else if(name==StringResources.GetString(-1029296385)) {
				CreateForeignKeys=prop.AsBool();
			} else if(name==StringResources.GetString(-1029296476)) {
				var copying=prop.InnerText;
				// One recognised text selects no data copying. Another aborts the load with an
				// exception, leaving in place the options already set by earlier elements. Any
				// other text copies everything.
				if(copying==StringResources.GetString(-1029297778)) {
					DataCopying=DataCopying.None;
				} else if(copying==StringResources.GetString(-1029297792)) {
					throw new Exception(StringResources.GetString(-1029297737));
				} else {
					DataCopying=DataCopying.Everything;
				}
			} else if(name==StringResources.GetString(-1029296410)) {
				Model.LogFileOption().Value=prop.InnerText;
			} else if(name==StringResources.GetString(-1029297920)) {
				Model.CertificateFileOption().Value=prop.InnerText;
			} else if(name==StringResources.GetString(-1029297885)) {
				Model.ErrorLogFileOption().Value=prop.InnerText;
			} else if(name==StringResources.GetString(-1029297852)) {
				Model.KeyFileOption().Value=prop.InnerText;
			}
		}
	}
	
	/// <summary>
	/// Null host and user strings become string.Empty. The domain and from address are passed
	/// through and may be null. FromName is assigned after construction.
	/// </summary>
	public static implicit operator MailerSettings(ReplicationOptionsViewModel p) => new(
		p.GetMailerHost() ?? string.Empty,
		p.GetUsername() ?? string.Empty,
		p.GetMailerUser() ?? string.Empty,
		p.GetMailerPort(),
		p.GetUseSsl(),
		p.GetMailerDomain(),
		p.GetFromAddress()
	) {
		FromName=p.GetFromName()
	};

	public ReplicationProjectType GetProjectType() => Model.ProjectTypeOption().Value;

	public void SetProjectType(ReplicationProjectType type) => Model.ProjectTypeOption().Value=type;

	/// <summary>
	/// RefreshOnModelChange, ApplyEngineDefaults, SyncCommonOptionsVisibility and LoadFromXml all
	/// set table creation through this property.
	/// </summary>
	public TableCreation TableCreation {
		get => Model.TableCreation.Value;
		set => Model.TableCreation.Value=value;
	}

	/// <summary>
	/// Delta and Append values make RefreshOnModelChange switch to existing tables and turn off
	/// indexes and foreign keys.
	/// </summary>
	public DataCopying DataCopying {
		get => Model.DataCopying.Value;
		set => Model.DataCopying.Value=value;
	}

	public bool FetchMetaOnlyForSelectedTables {
		get => Model.FetchMetaOnlyForSelectedTables.Value;
		set => Model.FetchMetaOnlyForSelectedTables.Value=value;
	}

	/// <summary>
	/// ApplyRecordLimit can force this to false and disable its option.
	/// </summary>
	public bool NeverCountRecords {
		get => Model.NeverCountRecords.Value;
		set => Model.NeverCountRecords.Value=value;
	}

	public DataValidation GetDataValidation() => Model.ValidationModeOption().Value;

	public void SetDataValidation(DataValidation validation) => Model.ValidationModeOption().Value=validation;

	public bool GetReplicateRows() => Model.HiddenFlagOption().Value;

	public void SetReplicateRows(bool val) => Model.HiddenFlagOption().Value=val;

	/// <summary>
	/// Cleared by SyncCommonOptionsVisibility when the target lacks index support.
	/// </summary>
	public bool CreateIndexes {
		get => Model.CreateIndexes.Value;
		set => Model.CreateIndexes.Value=value;
	}

	/// <summary>
	/// Cleared by SyncCommonOptionsVisibility when the target lacks foreign-key support.
	/// </summary>
	public bool CreateForeignKeys {
		get => Model.CreateForeignKeys.Value;
		set => Model.CreateForeignKeys.Value=value;
	}

	/// <summary>
	/// SyncCommonOptionsVisibility clears this unless IncludeViewsOption is enabled, which requires
	/// partition support on the target and recreated tables.
	/// </summary>
	public bool GetPartitioning() => Model.IncludeViewsOption().Value;

	public void SetPartitioning(bool val) => Model.IncludeViewsOption().Value=val;

	public bool GetValidateRows() => Model.IncludeTriggersOption().Value;

	public void SetValidateRows(bool val) => Model.IncludeTriggersOption().Value=val;

	public DistributionPolicy GetDistributionPolicy() => Model.DistributionModeOption().Value;

	public void SetDistributionPolicy(DistributionPolicy policy) => Model.DistributionModeOption().Value=policy;

	public TableIndexing GetTableIndexing() => Model.IndexingModeOption().Value;

	/// <summary>
	/// ApplyEngineDefaults sets ClusteredColumnstoreIndex here for SQLDataWarehouseODBC targets.
	/// </summary>
	public void SetTableIndexing(TableIndexing val) => Model.IndexingModeOption().Value=val;

	/// <summary>
	/// This option and the following ones up to LogTimestampsOption, apart from
	/// CopySequencesOption, are hidden by UpdateVisibility for Custom projects.
	/// </summary>
	public bool GetIncludeViews() => Model.SkipEmptyTablesOption().Value;

	public void SetIncludeViews(bool val) => Model.SkipEmptyTablesOption().Value=val;

	public bool GetIncludeTriggers() => Model.SkipViewsOption().Value;

	public void SetIncludeTriggers(bool val) => Model.SkipViewsOption().Value=val;

	public bool GetIncludeSequences() => Model.KeepTempFilesOption().Value;

	public void SetIncludeSequences(bool val) => Model.KeepTempFilesOption().Value=val;

	public string GetConnectionLabel() => Model.OutputFolderOption().Value;

	public void SetConnectionLabel(string val) => Model.OutputFolderOption().Value=val;

	/// <summary>
	/// OutputPrefixOption is visible only for Custom projects.
	/// </summary>
	public string GetSourceName() => Model.OutputPrefixOption().Value;

	public void SetSourceName(string val) => Model.OutputPrefixOption().Value=val;

	public bool GetIncludeProcedures() => Model.CopySchemaOption().Value;

	public void SetIncludeProcedures(bool val) => Model.CopySchemaOption().Value=val;

	public bool GetIncludeFunctions() => Model.CopyCommentsOption().Value;

	public void SetIncludeFunctions(bool val) => Model.CopyCommentsOption().Value=val;

	public bool GetIncludeSynonyms() => Model.CopyDefaultsOption().Value;

	public void SetIncludeSynonyms(bool val) => Model.CopyDefaultsOption().Value=val;

	public bool GetIncludeUsers() => Model.CopySequencesOption().Value;

	public void SetIncludeUsers(bool val) => Model.CopySequencesOption().Value=val;

	public bool GetIncludeRoles() => Model.LogVerboseOption().Value;

	public void SetIncludeRoles(bool val) => Model.LogVerboseOption().Value=val;

	public bool GetIncludeIndexes() => Model.LogTimestampsOption().Value;

	public void SetIncludeIndexes(bool val) => Model.LogTimestampsOption().Value=val;

	/// <summary>
	/// ApplyRecordLimit caps this value.
	/// </summary>
	public int GetRowLimit() => Model.ThreadCountOption().Value;

	public void SetRowLimit(int val) => Model.ThreadCountOption().Value=val;

	public string GetFilterText() => Model.ThreadPrefixOption().Value;

	public void SetFilterText(string val) => Model.ThreadPrefixOption().Value=val;

	/// <summary>
	/// Forced to 0 by SyncCommonOptionsVisibility whenever RetryCountOption is disabled or hidden.
	/// </summary>
	public int GetIngestionBatchSize() => Model.RetryCountOption().Value;

	public void SetIngestionBatchSize(int val) => Model.RetryCountOption().Value=val;

	/// <summary>
	/// Cleared by ApplyEngineDefaults for MySql and MariaDB targets, and by the sync whenever
	/// UseCompressionOption is disabled.
	/// </summary>
	public bool GetSliceIngestion() => Model.UseCompressionOption().Value;

	public void SetSliceIngestion(bool val) => Model.UseCompressionOption().Value=val;

	public int GetTimeout() => Model.TimeoutSecondsOption().Value;

	public void SetTimeout(int val) => Model.TimeoutSecondsOption().Value=val;

	/// <summary>
	/// Kept only while UseBatchingOption is enabled, meaning at least one source supports
	/// partitions or is ODBC.
	/// </summary>
	public bool GetPartitionedCopy() => Model.UseBatchingOption().Value;

	public void SetPartitionedCopy(bool val) => Model.UseBatchingOption().Value=val;

	public int GetRetryCount() => Model.BatchSizeOption().Value;

	public void SetRetryCount(int val) => Model.BatchSizeOption().Value=val;

	public int GetBatchSize() => Model.MaxRowsOption().Value;

	public void SetBatchSize(int val) => Model.MaxRowsOption().Value=val;

	public string GetExcludeFilter() => Model.ColumnPrefixOption().Value;

	public void SetExcludeFilter(string val) => Model.ColumnPrefixOption().Value=val;

	public int GetCommandTimeout() => Model.MaxErrorsOption().Value;

	public void SetCommandTimeout(int val) => Model.MaxErrorsOption().Value=val;

	public int GetParallelCount() => Model.ParallelDegreeOption().Value;

	public void SetParallelCount(int val) => Model.ParallelDegreeOption().Value=val;

	public string GetTargetSchema() => Model.PreScriptOption().Value;

	public void SetTargetSchema(string val) => Model.PreScriptOption().Value=val;

	public string GetTargetPrefix() => Model.PostScriptOption().Value;

	public void SetTargetPrefix(string val) => Model.PostScriptOption().Value=val;

	/// <summary>
	/// Kept only while a source or the target is a parsing database.
	/// </summary>
	public bool GetParsingEnabled() => Model.DryRunOption().Value;

	public void SetParsingEnabled(bool val) => Model.DryRunOption().Value=val;

	public string GetParsingFilter() => Model.TempFolderOption().Value;

	public void SetParsingFilter(string val) => Model.TempFolderOption().Value=val;

	public Nullability GetNullabilityMode() => Model.NullHandlingOption().Value;

	public void SetNullabilityMode(Nullability val) => Model.NullHandlingOption().Value=val;

	public bool GetAllowUnicode() => Model.IncludeNullableOption().Value;

	public void SetAllowUnicode(bool val) => Model.IncludeNullableOption().Value=val;

	/// <summary>
	/// Switched on by RefreshOnModelChange when the project type becomes Conversion.
	/// </summary>
	public bool GetRecreateTables() => Model.IncludeDefaultsOption().Value;

	public void SetRecreateTables(bool val) => Model.IncludeDefaultsOption().Value=val;

	/// <summary>
	/// Kept only with recreated tables on a target that supports user data types.
	/// </summary>
	public bool GetCopyUserTypes() => Model.ForceRecreateOption().Value;

	public void SetCopyUserTypes(bool val) => Model.ForceRecreateOption().Value=val;

	/// <summary>
	/// Kept only with recreated tables on a target that supports computed columns.
	/// </summary>
	public bool GetCopyComputedColumns() => Model.UseTransactionsOption().Value;

	public void SetCopyComputedColumns(bool val) => Model.UseTransactionsOption().Value=val;

	public int GetColumnLimit() => Model.CommandTimeoutOption().Value;

	public void SetColumnLimit(int num) => Model.CommandTimeoutOption().Value=num;

	/// <summary>
	/// LoadFromXml writes ConnectionTagOption directly, the same option read here.
	/// </summary>
	public string GetCustomPrefix() => Model.ConnectionTagOption().Value;

	public void SetCustomPrefix(string val) => Model.ConnectionTagOption().Value=val;

	/// <summary>
	/// Set to Auto for fabric engines by ApplyEngineDefaults, and from the casing element by
	/// LoadFromXml.
	/// </summary>
	public CasingMode GetNameCasing() => Model.NamingCaseOption().Value;

	public void SetNameCasing(CasingMode val) => Model.NamingCaseOption().Value=val;

	public string GetSchemaMapping() => Model.HeaderNoteOption().Value;

	public void SetSchemaMapping(string val) => Model.HeaderNoteOption().Value=val;

	public string GetTableMapping() => Model.FooterNoteOption().Value;

	public void SetTableMapping(string val) => Model.FooterNoteOption().Value=val;

	public string GetColumnMapping() => Model.ExcludeListOption().Value;

	public void SetColumnMapping(string val) => Model.ExcludeListOption().Value=val;

	public string GetOutputPath() => Model.IncludeListOption().Value;

	public void SetOutputPath(string val) => Model.IncludeListOption().Value=val;

	public string GetLogPath() => Model.ExtraNotesOption().Value;

	public void SetLogPath(string val) => Model.ExtraNotesOption().Value=val;

	/// <summary>
	/// When this option changes, RefreshOnModelChange uses its ValueString as the base for all six
	/// table names.
	/// </summary>
	public string GetBasePath() => Model.RunButtonOption().ValueString;

	public void SetBasePath(string val) => Model.RunButtonOption().ValueString=val;

	/// <summary>
	/// Any change to this option makes RefreshOnModelChange clear all six table names.
	/// </summary>
	public string GetOutputFolder() => Model.StopButtonOption().ValueString;

	public void SetOutputFolder(string val) => Model.StopButtonOption().ValueString=val;

	public LogSavingStrategy GetLogSaving() => Model.LogRetentionOption().Value;

	public void SetLogSaving(LogSavingStrategy val) => Model.LogRetentionOption().Value=val;

	/// <summary>
	/// This accessor and the five table accessors below are rewritten together by
	/// RefreshOnModelChange.
	/// </summary>
	public string GetConflictTable() => Model.SourceFileOption().Value;

	public void SetConflictTable(string val) => Model.SourceFileOption().Value=val;

	public string GetDeltaTable() => Model.TargetFileOption().Value;

	public void SetDeltaTable(string val) => Model.TargetFileOption().Value=val;

	public string GetErrorTable() => Model.SchemaFileOption().Value;

	public void SetErrorTable(string val) => Model.SchemaFileOption().Value=val;

	public string GetStateTable() => Model.ScriptFileOption().Value;

	public void SetStateTable(string val) => Model.ScriptFileOption().Value=val;

	public string GetHistoryTable() => Model.MappingFileOption().Value;

	public void SetHistoryTable(string val) => Model.MappingFileOption().Value=val;

	public string GetMetaTable() => Model.ConfigFileOption().Value;

	public void SetMetaTable(string val) => Model.ConfigFileOption().Value=val;

	public bool GetForceRefresh() => Model.UseCustomMappingOption().Value;

	public void SetForceRefresh(bool val) => Model.UseCustomMappingOption().Value=val;

	/// <summary>
	/// LoadFromXml fills LogFileOption, ErrorLogFileOption, CertificateFileOption and
	/// KeyFileOption, so older XML files populate the login, password, server and database
	/// accessors.
	/// </summary>
	public string GetLoginName() => Model.LogFileOption().Value;

	public void SetLoginName(string val) => Model.LogFileOption().Value=val;

	public string GetPassword() => Model.ErrorLogFileOption().Value;

	public void SetPassword(string val) => Model.ErrorLogFileOption().Value=val;

	public string GetDomain() => Model.ReportFileOption().Value;

	public void SetDomain(string val) => Model.ReportFileOption().Value=val;

	public string GetServer() => Model.CertificateFileOption().Value;

	public void SetServer(string val) => Model.CertificateFileOption().Value=val;

	public string GetDatabase() => Model.KeyFileOption().Value;

	public void SetDatabase(string val) => Model.KeyFileOption().Value=val;

	public string GetInstance() => Model.LicenseFileOption().Value;

	public void SetInstance(string val) => Model.LicenseFileOption().Value=val;

	/// <summary>
	/// True when either value passes HasContent; the other Has checks below work the same way on
	/// their own values.
	/// </summary>
	public bool HasServerOrDatabase() => GetServer().HasContent() || GetDatabase().HasContent();

	public bool HasInstance() => GetInstance().HasContent();

	public bool HasLoginCredentials() => GetLoginName().HasContent() || GetPassword().HasContent();

	public bool HasDomain() => GetDomain().HasContent();

	public MailerBehavior GetMailerBehavior() => Model.MailerModeOption().Value;

	public void SetMailerBehavior(MailerBehavior val) => Model.MailerModeOption().Value=val;

	/// <summary>
	/// The mailer accessors below supply the implicit MailerSettings conversion.
	/// </summary>
	public string GetMailerHost() => Model.SmtpHostOption().Value;

	public void SetMailerHost(string val) => Model.SmtpHostOption().Value=val;

	public string GetMailerUser() => Model.SmtpUserOption().Value;

	public void SetMailerUser(string val) => Model.SmtpUserOption().Value=val;

	public int GetMailerPort() => Model.SmtpPortOption().Value;

	public void SetMailerPort(int val) => Model.SmtpPortOption().Value=val;

	public string GetMailerDomain() => Model.SmtpSenderOption().Value;

	public void SetMailerDomain(string val) => Model.SmtpSenderOption().Value=val;

	public string GetFromAddress() => Model.SmtpPasswordOption().Value;

	public void SetFromAddress(string val) => Model.SmtpPasswordOption().Value=val;

	public bool GetUseSsl() => Model.UseSslOption().Value;

	public void SetUseSsl(bool val) => Model.UseSslOption().Value=val;

	public string GetUsername() => Model.MailRecipientOption().Value;

	public void SetUsername(string val) => Model.MailRecipientOption().Value=val;

	public string GetFromName() => Model.MailCopyOption().Value;

	public void SetFromName(string val) => Model.MailCopyOption().Value=val;

	public bool GetAllowAnonymous() => Model.NotifyOnFailureOption().Value;

	public void SetAllowAnonymous(bool val) => Model.NotifyOnFailureOption().Value=val;

	/// <summary>
	/// Reset to false by RefreshOnModelChange when the project type becomes Replication or
	/// Custom.
	/// </summary>
	public bool GetUseExistingTables() => Model.NotifyOnSuccessOption().Value;

	public void SetUseExistingTables(bool val) => Model.NotifyOnSuccessOption().Value=val;

	/// <summary>
	/// Kept only while the target supports single inserts.
	/// </summary>
	public bool GetSingleInserts() => Model.AttachLogOption().Value;

	public void SetSingleInserts(bool val) => Model.AttachLogOption().Value=val;

	/// <summary>
	/// When block is set, NeverCountRecords is forced to false and its option disabled. Passing
	/// block as false does not re-enable the option.
	/// </summary>
	public void ApplyRecordLimit(bool block,int? maxRows) {
		if(block) {
			NeverCountRecords=false;
			Model.NeverCountRecords.Enabled=false;
		}
		// Example: a current limit of 1000 with maxRows 500 gives 500, while a current limit of
		// 200 stays 200. A null or non-positive maxRows lifts the limit to int.MaxValue.
		SetRowLimit(maxRows.GetValueOrDefault()>0?Math.Min(GetRowLimit(),maxRows.Value):int.MaxValue);
	}
}
