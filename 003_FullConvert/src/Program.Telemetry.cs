/*
 * What the run telemetry tells of a project's options (ReplicationProject3.ToTelemetry): the names of
 * the options whose values differ from a new project's options of the same type.
 */
using System.Linq;

using Util;

public partial class ReplicationOptionsViewModel {
	public string GetChangedOptionNames(ReplicationProjectType projectType) {
		var defaults=new ReplicationOptionsViewModel(projectType).Model;
		return string.Join(",",Model.OptionList.Where(o => defaults.FindOption(o.Name)?.ValueString!=o.ValueString).Select(o => o.Name));
	}
}
