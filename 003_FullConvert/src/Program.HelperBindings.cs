/*
 * Records the value each option held when tracking began. On every model change it applies the
 * cross-option rules, re-runs the visibility sync and notes whether the changed option now differs
 * from its recorded value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using ReplicationEngine.Options;
using Serilog.Events;
using Util;
using Util.Email;
using Util.Extensions;
using Util.Options.Model;

public partial class ReplicationOptionsViewModel {
	/// <summary>
	/// Filled by this instance's CaptureOriginalValues call; these are the options that
	/// HasTrackedChanges and HasTableCreationChanged check.
	/// </summary>
	private Option[] _binding,_globalBinding;
	/// <summary>
	/// For each option, last holds its value at capture and toCopy holds its current value while
	/// that differs from last, or null when they are equal. The map stays null until Initialize
	/// captures it.
	/// </summary>
	private Dictionary<Option,(string last,string toCopy)> InitialValues;

	public Dictionary<Option,(string last,string toCopy)> CaptureOriginalValues(ReplicationOptions prj) {
		_globalBinding=[prj.TableCreation];
		_binding=[
			prj.TableCreation,prj.DataCopying,prj.ValidationModeOption(),
			prj.OutputPrefixOption(),prj.ConnectionTagOption(),
			prj.NamingCaseOption(),prj.IncludeDefaultsOption(),
			prj.DryRunOption(),prj.ForceRecreateOption(),prj.UseTransactionsOption(),
			prj.IncludeViewsOption(),prj.CommandTimeoutOption(),prj.IndexingModeOption(),
			prj.HeaderNoteOption(),prj.FooterNoteOption(),prj.ExcludeListOption(),
			prj.IncludeListOption(),prj.ExtraNotesOption()
		];
		var result=new Dictionary<Option,(string,string)>();
		foreach(var option in prj.OptionList) {
			// Dictionary.Add throws if OptionList contains the same option twice.
			result.Add(option,(option.ValueString,null));
		}
		return result;
	}

	private void RefreshOnModelChange(object o,PropertyChangedEventArgs e) {
		if(Model.ProjectTypeOption().Equals(o)) {
			switch(GetProjectType()) {
				// Only these three project types are handled; any other leaves the options
				// untouched.
				case ReplicationProjectType.Conversion:
					TableCreation=TableCreation.Recreate;
					CreateIndexes=Model.CreateIndexes.Enabled;
					CreateForeignKeys=Model.CreateForeignKeys.Enabled;
					SetRecreateTables(true);
					break;
				case ReplicationProjectType.Replication:
				case ReplicationProjectType.Custom:
					TableCreation=TableCreation.ExpectExisting;
					CreateIndexes=CreateForeignKeys=false;
					SetUseExistingTables(false);
					break;
			}
		} else if(Model.TableCreation.Equals(o)) {
			bool recreate=TableCreation==TableCreation.Recreate;
			// With Recreate and Append, both flags stay off; with Recreate and Delta, they turn on
			// and Delta is then replaced by Everything.
			CreateIndexes=recreate&&DataCopying!=DataCopying.Append;
			CreateForeignKeys=recreate&&DataCopying!=DataCopying.Append;
			if(recreate&&DataCopying==DataCopying.Delta) {
				DataCopying=DataCopying.Everything;
			}
		} else if(Model.DataCopying.Equals(o)&&DataCopying is DataCopying.Delta or DataCopying.Append) {
			CreateIndexes=CreateForeignKeys=false;
			TableCreation=TableCreation.ExpectExisting;
		} else if(Model.StopButtonOption().Equals(o)) {
			SetDeltaTable(null);
			SetErrorTable(null);
			SetStateTable(null);
			SetHistoryTable(null);
			SetConflictTable(null);
			SetMetaTable(null);
		} else if(Model.RunButtonOption().Equals(o)) {
			// Table names are built as base, then separator, then a fixed suffix. With an empty
			// base the separator is dropped and only the suffixes remain.
			var fold=Model.RunButtonOption().ValueString;
			fold=fold.HasContent()?fold+StringResources.GetString(-1029271673):fold;
			SetDeltaTable(fold+StringResources.GetString(-1029296189));
			SetErrorTable(fold+StringResources.GetString(-1029296142));
			SetStateTable(fold+StringResources.GetString(-1029296609));
			SetHistoryTable(fold+StringResources.GetString(-1029296633));
			SetMetaTable(fold+StringResources.GetString(-1029296589));
			SetConflictTable(fold+StringResources.GetString(-1029296547));
		}
		SyncOptionsVisibility();
		// The cast throws for any sender that is not an Option.
		var prop=(Option)o;
		if(InitialValues?.TryGetValue(prop,out var initial)??false) {
			var val=prop.ValueString;
			// Two nulls count as unchanged. Example: last "5" and new value "7" give toCopy "7";
			// setting the value back to "5" resets toCopy to null.
			initial.toCopy=(initial.last==null&&val==null)||initial.last==val?null:val;
			InitialValues[prop]=initial;
		}
	}
}
