/*
 * Captioned, ordered group of options with a plain Visible flag that, unlike Option.Visible,
 * raises no change notification. Options reads the list through a read-only view.
 */
namespace Util.Options.Model;

/// <summary>
/// Represents a container for a set of Option objects.
/// </summary>
public class OptionsSection {
	private readonly List<Option> _options;

	private readonly string _caption;

	private bool _visible;

	/// <summary>
	/// Initializes a new instance of the <see cref="OptionsSection"/> class with the specified caption.
	/// </summary>
	/// <param name="caption">The caption for the options section.</param>
	public OptionsSection(string caption, bool visible = true) {
		_options = [];
		this._caption = caption;
		_visible = visible;
	}

	/// <summary>
	/// Gets the caption of the options section.
	/// </summary>
	public string Caption => _caption;

	public bool Visible {
		get => _visible;
		set => _visible = value;
	}

	/// <summary>
	/// Gets a readonly list containing all options in the section.
	/// </summary>
	public IReadOnlyCollection<Option> Options =>
		_options.AsReadOnly(); // Expose the full list of options

	/// <summary>
	/// Adds a new option to the section.
	/// </summary>
	/// <param name="item">The option to add.</param>
	public void Add(Option item) => _options.Add(item);

	/// <summary>
	/// Adds a list of new option to the section.
	/// </summary>
	/// <param name="items">The options to add.</param>
	public void Add(params Option[] items) => _options.AddRange(items);

	/// <summary>
	/// Matches the current name only, by exact ordinal comparison, unlike Options.FindOption, which
	/// also checks old names and uses EqualsSimple. Returns null when nothing matches and the first
	/// option when names repeat.
	/// </summary>
	public Option? Find(string optionName) =>
		_options.FirstOrDefault(a => a.Name == optionName);

	#region Object-Behaviors

	/// <summary>
	/// Converts the section's caption to its string representation.
	/// </summary>
	/// <returns>Returns the section's caption.</returns>
	public override string ToString() => "OptionSection: " + Caption;

	#endregion
}
