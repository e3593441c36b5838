/*
 * Holds the normalization switches that row hashing reads when turning cell values into bytes, and
 * builds them from project settings.
 */
using Util;

namespace ReplicationEngine.Options;

/// <summary>
/// Holds the configurations for a data comparison operation.
/// </summary>
public record ValueComparisonOptions {

	public ValueComparisonOptions() { }

	#region Properties

	/// <summary>
	/// If true, then <see cref="DateTime"/> values will not regard
	/// <see cref="DateTime.Millisecond"/>, <see cref="DateTime.Microsecond"/> and
	/// <see cref="DateTime.Nanosecond"/> minor values.
	/// </summary>
	public bool IgnoreFractionalSeconds { get; init; }

	/// <summary>
	/// If <see langword="true"/>, any empty strings will be treated as the same as database <c>NULL</c>.
	/// </summary>
	public bool EmptyStringsSameAsNulls { get; init; }

	/// <summary>
	/// If <see langword="true"/>, any character sequence of a
	/// <see cref="Environment.NewLine"/> (<c>CrLf</c>) followed by a null-character is ignored; likewise, a
	/// <c>CrLf</c>, or a stand-alone <c>CarriageReturn</c> or <c>NewLine</c> is ignored if followed by a null
	/// character.
	/// </summary>
	public bool IgnoreNullCharacter { get; init; }

	#endregion

	#region Methods

	/// <summary>
	/// Null settings are replaced by fresh DataComparison settings before reading, so the result is
	/// never null; these three getters are the same ones the DataComparisonOptions conversion uses,
	/// so both give the same values here.
	/// </summary>
	public static implicit operator ValueComparisonOptions(ReplicationSettings options) {
		if (options == null)
			options = new ReplicationSettings(ReplicationProjectType.DataComparison);
		return new() {
			IgnoreFractionalSeconds = options.GetPrimaryKeyEnabled(),
			EmptyStringsSameAsNulls = options.GetUniqueKeysEnabled(),
			IgnoreNullCharacter = options.GetDefaultsEnabled()
		};
	}

	#endregion
}
