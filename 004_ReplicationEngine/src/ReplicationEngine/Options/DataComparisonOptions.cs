/*
 * Extends the value-comparison options with flags for which kinds of row difference to detect and
 * what the diff files carry, and builds that set from project settings.
 */
using Util;

namespace ReplicationEngine.Options;

/// <summary>
/// Holds the configurations for a data comparison operation.
/// </summary>
public record DataComparisonOptions : ValueComparisonOptions {

	/// <summary>
	/// DiffFileTargetData starts true; every other flag defaults to false.
	/// </summary>
	public DataComparisonOptions() {
		DiffFileTargetData = true;
	}

	#region Properties

	public bool DetectInserts { get; init; }

	public bool DetectUpdates { get; init; }

	public bool DetectDeletes { get; init; }

	/// <summary>
	/// Specifies if all columns (<see langword="true"/>) or just primary keys (<see
	/// langword="false"/>) shall be reported in complete rows.
	/// </summary>
	public bool DiffFileWholeRows { get; init; }

	/// <summary>
	/// If false, then the changeset will only require the database record ID; otherwise it will satisfy all destination
	/// data as well. By default the Target data is carried inside the update files.
	/// </summary>
	public bool DiffFileTargetData { get; init; }

	#endregion

	/// <summary>
	/// Null settings are replaced by fresh DataComparison settings, so the conversion never returns
	/// null. Each option is copied from one settings getter, and the three inherited options come
	/// from the same getters the base conversion uses.
	/// </summary>
	public static implicit operator DataComparisonOptions(ReplicationSettings options) {
		if (options == null)
			options = new ReplicationSettings(ReplicationProjectType.DataComparison);
		return new() {
			DetectInserts = options.GetIdentityEnabled(),
			DetectUpdates = options.GetCollationEnabled(),
			DetectDeletes = options.GetCommentsEnabled(),
			DiffFileWholeRows = options.GetSequencesEnabled(),
			DiffFileTargetData = options.GetViewsEnabled(),
			IgnoreFractionalSeconds = options.GetPrimaryKeyEnabled(),
			EmptyStringsSameAsNulls = options.GetUniqueKeysEnabled(),
			IgnoreNullCharacter = options.GetDefaultsEnabled()
		};
	}
}
