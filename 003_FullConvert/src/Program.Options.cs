/*
 * Derives option defaults, visibility and enabled states from the project type and from what the
 * target and source databases support. Initialize stores those databases, runs one sync pass, then
 * subscribes RefreshOnModelChange so later edits re-run the same pass, and records the baseline
 * values. Detach undoes the subscriptions. Each sync runs in a fixed order: visibility, then
 * enabled states, then clamping of values, which reads the flags the first two steps set.
 */
using System;
using System.Linq;
using Meta;
using MetaAdapter.Base;
using MetaAdapter.Base.Import;
using ReplicationEngine.Options;
using Serilog.Events;
using Util;
using Util.Email;
using Util.Options.Model;

public partial class ReplicationOptionsViewModel {
	private readonly ReplicationOptions pro;

	/// <summary>
	/// Both stay null until Initialize sets them. The sync methods dereference them, so Initialize
	/// must receive non-null values before any sync runs; only ApplyEngineDefaults tolerates a null
	/// API.
	/// </summary>
	private Meta.Interfaces.IDatabase[] DBs;
	private Meta.Interfaces.IDatabase API;

	public ReplicationOptionsViewModel(ReplicationProjectType procType = ReplicationProjectType.Conversion) {
		pro=new ReplicationOptions(procType);
	}
	
	public ReplicationOptions Model => pro;
	
	/// <summary>Sets option values depending on the project type and the target engine.</summary>
	public void ApplyEngineDefaults() {
		// Conversion projects get recreated tables plus indexes and foreign keys; every other
		// project type expects existing tables and turns both off.
		var hasConv=(GetProjectType().HasConversion());
		TableCreation=hasConv?TableCreation.Recreate:TableCreation.ExpectExisting;
		CreateIndexes=CreateForeignKeys=hasConv;
		// Engine-specific tweaks apply only once a target database is known; with a null API only
		// the project-type defaults are set.
		if(API!=null) {
			var apiType=API.Engine.Type;
			if(apiType.IsFabricEngine()) {
				SetNameCasing(CasingMode.Default);
			}
			if(apiType==Meta.EngineType.SynapseDw) {
				SetTableIndexing(TableIndexing.ClusteredColumnstoreIndex);
			}
			if(apiType==Meta.EngineType.MySQL||apiType==Meta.EngineType.MariaDB) {
				SetSliceIngestion(false);
			}
		}
	}

	/// <summary>
	/// Order matters. Syncing before the handlers are attached means its adjustments reach neither
	/// RefreshOnModelChange nor changedEv, and capturing InitialValues last makes the synced values
	/// the baseline.
	/// </summary>
	public void Initialize(Meta.Interfaces.IDatabase[] dbs,Meta.Interfaces.IDatabase api,System.ComponentModel.PropertyChangedEventHandler changedEv) {
		DBs=dbs;API=api;
		SyncOptionsVisibility();
		Model.PropertyChanged+=RefreshOnModelChange;
		Model.StartTracking();
		if(changedEv!=null) Model.PropertyChanged+=changedEv;
		InitialValues=CaptureOriginalValues(Model);
	}

	/// <summary>
	/// Must be given the same handler instance that was passed to Initialize; otherwise that
	/// handler stays subscribed.
	/// </summary>
	public void Detach(System.ComponentModel.PropertyChangedEventHandler changedEv) {
		Model.PropertyChanged-=RefreshOnModelChange;
		Model.StopTracking();
		if(changedEv!=null) Model.PropertyChanged-=changedEv;
	}

	private void SyncOptionsVisibility() {
		UpdateVisibility();
		UpdateEnabledStates();
		SyncCommonOptionsVisibility();
	}

	protected virtual void UpdateEnabledStates() {
		var APIType=API.Engine.Type;
		// True only when tables are recreated; several options below are enabled only in that
		// case.
		bool replaceTryDelta=(TableCreation==TableCreation.Recreate);
		// For MySql both choices are locked, and SyncCommonOptionsVisibility then pins them to
		// Recreate and Everything for conversion projects.
		if(APIType==Meta.EngineType.MySQL) {
			Model.TableCreation.Enabled=false;
			Model.DataCopying.Enabled=false;
		}
		Model.CreateIndexes.Enabled=API.SupportsIndexes;
		Model.CreateForeignKeys.Enabled=API.SupportsForeignKeys;
		Model.DistributionModeOption().Enabled=API.SupportsDistribution&&replaceTryDelta;
		// An empty DBs array leaves this option disabled.
		Model.UseBatchingOption().Enabled=DBs.Any(d => (d.SupportsPartitions||d.Engine.Type==Meta.EngineType.ODBC));
		Model.IncludeViewsOption().Enabled=API.SupportsPartitions&&replaceTryDelta;
		// When an importer exists for the engine, compression is only ever disabled here, when it
		// cannot ingest per slice; otherwise its Enabled flag is left unchanged. Without an
		// importer, the engine type decides.
		if(IDataImporter.TryNewImporter(APIType,out var imp)) {
			if(!imp.CanIngestPerSlice(API)) {
				Model.UseCompressionOption().Enabled=false;
			}
		} else {
			Model.UseCompressionOption().Enabled=APIType!=Meta.EngineType.YugabyteDB;
		}
		Model.IncludeDefaultsOption().Enabled=replaceTryDelta;
		Model.NullHandlingOption().Enabled=replaceTryDelta;
		Model.IncludeNullableOption().Enabled=replaceTryDelta;
		Model.ForceRecreateOption().Enabled=(replaceTryDelta&&API.SupportsUserDataTypes);
		Model.UseTransactionsOption().Enabled=(replaceTryDelta&&API.SupportsComputedColumns);
		Model.DryRunOption().Enabled=DBs.Any(d => d is Meta.Interfaces.IParsingDatabase)||API is Meta.Interfaces.IParsingDatabase;
		Model.AttachLogOption().Enabled=API.SupportsSingleInserts;
	}

	/// <summary>Show/hide options depending on the project type.</summary>
	protected virtual void UpdateVisibility() {
		var hasConv=GetProjectType().HasConversion();
		var hasRep=GetProjectType().HasReplication();
		Model.TableSection.Visible=hasConv;
		Model.DataSection.Visible=hasConv;
		Model.IndexSection.Visible=hasRep;
		Model.SourceSection.Visible=hasRep;
		// False only for Custom projects, where the output prefix is shown and the
		// options below are hidden.
		var dbCreAllowed=!(GetProjectType()==ReplicationProjectType.Custom);
		Model.OutputPrefixOption().Visible=!dbCreAllowed;
		Model.SkipEmptyTablesOption().Visible=dbCreAllowed;
		Model.SkipViewsOption().Visible=dbCreAllowed;
		Model.KeepTempFilesOption().Visible=dbCreAllowed;
		Model.CopySchemaOption().Visible=dbCreAllowed;
		Model.CopyCommentsOption().Visible=dbCreAllowed;
		Model.CopyDefaultsOption().Visible=dbCreAllowed;
		Model.LogVerboseOption().Visible=dbCreAllowed;
		Model.LogTimestampsOption().Visible=dbCreAllowed;
		// SyncCommonOptionsVisibility zeroes the batch size whenever this option is hidden or
		// disabled.
		Model.RetryCountOption().Visible=hasConv&&API.HasIngestion;
		Model.MaxRowsOption().Visible=hasConv;
		Model.IncludeDefaultsOption().Visible=hasConv;
		Model.NullHandlingOption().Visible=hasConv;
		Model.IncludeNullableOption().Visible=hasConv;
		Model.ForceRecreateOption().Visible=hasConv;
		Model.UseTransactionsOption().Visible=hasConv;
		Model.IncludeListOption().Visible=hasConv;
		Model.ExtraNotesOption().Visible=hasConv;
	}

	protected virtual void SyncCommonOptionsVisibility() {
		if(API.Engine.Type==Meta.EngineType.MySQL&&GetProjectType()==ReplicationProjectType.Conversion){
			TableCreation=TableCreation.Recreate;
			DataCopying=DataCopying.Everything;
		}
		// From here on each value is ANDed with its option's Enabled flag, so a value can only be
		// cleared, never switched on. For example, a target without index support ends with
		// CreateIndexes false.
		CreateIndexes&=(Model.CreateIndexes.Enabled);
		CreateForeignKeys&=(Model.CreateForeignKeys.Enabled);
		SetPartitioning(GetPartitioning()&&Model.IncludeViewsOption().Enabled);
		SetIngestionBatchSize(Model.RetryCountOption().Enabled&&Model.RetryCountOption().Visible?GetIngestionBatchSize():0);
		SetPartitionedCopy(GetPartitionedCopy()&&Model.UseBatchingOption().Enabled);
		SetSliceIngestion(GetSliceIngestion()&&Model.UseCompressionOption().Enabled);
		SetCopyUserTypes(GetCopyUserTypes()&&Model.ForceRecreateOption().Enabled);
		SetCopyComputedColumns(GetCopyComputedColumns()&&Model.UseTransactionsOption().Enabled);
		SetParsingEnabled(GetParsingEnabled()&&Model.DryRunOption().Enabled);
		SetSingleInserts(GetSingleInserts()&&Model.AttachLogOption().Enabled);
	}
}
