/*
 * Boolean option written with bool.ToString, which gives "True" or "False", and read back with
 * Convert.ToBoolean.
 */
namespace Util.Options.Options;

/// <summary>
///   Class for a boolean configuration.
/// </summary>
public class BoolOption : OptionValue<bool> {
	public BoolOption(string name,
		string caption,
		bool defaultValue = false,
		string? description = null,
		BadgeType? badgeType = null) : base(name,
		caption,
		defaultValue,
		description,
		badgeType) { }

	/// <summary>
	///   Converts the option to a string.
	/// </summary>
	/// <param name="item">The item to convert.</param>
	/// <returns>The string representation of the option.</returns>
	protected override string ToValueString(bool item) => item.ToString();

	/// <summary>
	///   Converts the string back to an option.
	/// </summary>
	/// <param name="item">The item to convert.</param>
	/// <returns>The option.</returns>
	protected override bool FromValueString(string item) =>
		Convert.ToBoolean(item);
}
