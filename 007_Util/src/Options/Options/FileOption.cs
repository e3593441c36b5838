/*
 * String option whose value is its own string form unchanged, with a Filter text that raises
 * PropertyChanged only when it changes.
 */
namespace Util.Options.Options;

public class FileOption : OptionValue<string> {
	private string _filter;

	public FileOption(string name,
		string caption,
		string defaultValue = null,
		string? description = null,
		BadgeType? badgeType = null) : base(name,
		caption,
		defaultValue,
		description,
		badgeType) { }

	protected override string ToValueString(string item) => item;

	protected override string FromValueString(string? item) => item;
	public string Filter {
		get => _filter;
		set {
			if (string.Equals(_filter, value, StringComparison.Ordinal)) {
				return;
			}

			_filter = value;
			OnPropertyChanged(nameof(Filter));
		}
	}
}
