/*
 * The switches the planner reads from the project options that no option of
 * ReplicationOptions holds. Each answers with the value of an option left at its default (off).
 */
public partial class ReplicationOptionsViewModel {
	/// <summary>The run writes the target's SQL script only; off: it changes the target.</summary>
	public bool IsScriptOnly() => false;

	/// <summary>The target tables are emptied before the load; off.</summary>
	public bool TruncateBeforeLoad() => false;

	/// <summary>The pre-load and post-load SQL of a load is left unset; off.</summary>
	public bool SkipLoadScripts() => false;

	/// <summary>Only the target-side metadata requests are read; off.</summary>
	public bool ReadsTargetOnly() => false;

	/// <summary>Self-referencing keys are nulled on load and filled in afterwards; off.</summary>
	public bool HandleSelfReferencingKeys() => false;

	/// <summary>The target's metadata is read before the load; not skipped.</summary>
	public bool SkipTargetMetadataRead() => false;

	/// <summary>
	/// How values compare in a validation: no option holds the three switches (fractional seconds,
	/// empty strings as nulls, null characters), so each stays at its default, off.
	/// </summary>
	public static explicit operator ReplicationEngine.Options.ValueComparisonOptions(ReplicationOptionsViewModel options) => new();
}
