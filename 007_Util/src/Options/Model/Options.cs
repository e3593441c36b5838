/*
 * Holds ordered sections of options and works across all of them: lookup by current or old name,
 * typed reads, loading values from XML child elements, and export as name/value pairs. It also
 * tracks changes against a snapshot taken by StartTracking and forwards each tracked change as
 * PropertyChanged.
 */
using System.ComponentModel;
using System.Text.Json.Serialization;

namespace Util.Options.Model;

/// <summary>
/// The binary provider options.
/// </summary>
public abstract class Options {
	private readonly List<OptionsSection> _sections = [];
	/// <summary>
	/// Holds, per option, its string value when tracking started and its current value, or null
	/// while the option still matches that start value. Keys hash by Name, so two options sharing
	/// one name make StartTracking throw on Add.
	/// </summary>
	private readonly Dictionary<Option, (string?, string?)> _changedOptions = [];

	/// <summary>
	/// Initializes a new instance the <see cref="Options"/> class.
	/// </summary>
	protected Options() { }

	public IEnumerable<Option> OptionList => Sections.SelectMany(a => a.Options);

	public Option? FindOption(string optionName) {
		// Searches current names in every section before any old names, so a current name wins
		// over another option's old alias. Returns null when neither matches.
		return Sections.SelectMany(a => a.Options.Where(a => a.Name.EqualsSimple(optionName)))
		   .FirstOrDefault()
		   ?? Sections.SelectMany(a => a.Options.Where(a => a.OldNames.Any(a => a.EqualsSimple(optionName))))
		   .FirstOrDefault();
	}

	public bool GetBool(string optionName) =>
		FindOption(optionName) as BoolOption is {} option
			? option.Value
			: false;

	public string? GetString(string optionName) =>
		(FindOption(optionName) switch {
			StringOption stringOption   => stringOption.Value,
			MemoOption memoOption => memoOption.Value,
			_ => null
		});

	/// <summary>
	/// PropertyChanged eventhandler.
	/// </summary>
	public event PropertyChangedEventHandler? PropertyChanged;

	public void StartTracking() {
		// Unsubscribing first stops repeated calls from attaching the handler twice. The snapshot
		// is taken before subscribing.
		StopTracking();
		_changedOptions.Clear();
		foreach (var option in OptionList) {
			_changedOptions.Add(option, (option.ValueString, null));
		}

		foreach (var option in OptionList) {
			option.ValueStringChanged += OnValueStringChanged;
		}
	}

	public void StopTracking() {
		foreach (var option in OptionList) {
			option.ValueStringChanged -= OnValueStringChanged;
		}
	}

	private void OnValueStringChanged(object sender,
		PropertyChangedEventArgs propertyChangedEventArgs) {
		// compare with initial value
		var option = (Option) sender;
		if (_changedOptions.TryGetValue(option, out var values)) {
			var currentValue = option.ValueString;
			var isInitialValue = (
				values.Item1 == null && currentValue == null) ||
				values.Item1 == currentValue;
			// Example: an option starts at "A" and changes to "B", which marks "B". Changing it
			// back to "A" clears the mark to null.
			values.Item2 = isInitialValue ? null : currentValue;
			_changedOptions[option] = values;
		}

		PropertyChanged?.Invoke(sender, propertyChangedEventArgs);
	}

	public bool HasOptionChanged(Option option) => _changedOptions.TryGetValue(option, out var values) &&
		values.Item2 is not null;

	public bool HasOptionChanged(params Option[] options) =>
		options is {Length: > 0,} && options.Any(HasOptionChanged);

	/// <summary>
	/// Reads the option values from XML.
	/// </summary>
	/// <param name="optionsNode">The XML node.</param>
	/// <param name="projectOverride"></param>
	public void ReadXml(System.Xml.XmlNode optionsNode, IProjectOverride projectOverride) {
		// Keyed by element name with InnerText as the value. Duplicate element names make
		// ToDictionary throw.
		var allItems = optionsNode.ChildNodes.OfType<System.Xml.XmlElement>()
		   .ToDictionary(a => a.Name, a => a.InnerText);

		foreach (var item in OptionList) {
			if (allItems.TryGetValue(item.Name, out var val)) {
				// The override's ref value is used only when OptionOverridden returns true.
				// Otherwise, or when there is no override object, the XML text is used. Options
				// without a matching element keep their current value.
				if (projectOverride != null && !projectOverride.OptionOverridden(item.Name, ref val)) {
					val = allItems[item.Name];
				}

				item.ValueString = val;
			}
		}
	}

	/// <summary>
	/// Gets a readonly list containing all sections.
	/// </summary>
	[JsonIgnore]
	// Expose the full list of sections
	public IReadOnlyList<OptionsSection> Sections => _sections.AsReadOnly();

	/// <summary>
	/// Adds a new options section.
	/// </summary>
	/// <param name="item">The section to add.</param>
	public void Add(OptionsSection item) => _sections.Add(item);

	/// <summary>
	/// Adds a list of new options section.
	/// </summary>
	/// <param name="items">The sections to add.</param>
	public void Add(params OptionsSection[] items) => _sections.AddRange(items);

	/// <summary>
	/// Build options as string value
	/// </summary>
	/// <returns></returns>
	public OptionData[] BuildData() {
		return OptionList.Select(a => new OptionData(a.Name, a.ValueString))
		   .ToArray();
	}
}
