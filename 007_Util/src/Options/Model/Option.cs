/*
 * Base for a named setting with an immutable name, old names, caption, description and badge, plus
 * Visible and Enabled flags that raise PropertyChanged only when the value really changes.
 * Subclasses implement ValueString and call OnValueChanged, which raises ValueStringChanged for
 * listeners such as the change tracking in Options. Equality and hashing use only the cached hash
 * of Name, so two options with the same name count as equal dictionary keys.
 */
using System.Collections.Concurrent;
using System.ComponentModel;

namespace Util.Options.Model;

/// <summary>
///   Base class for provider's configurations.
/// </summary>
public abstract class Option : INotifyPropertyChanged {
	private readonly string _name;
	private readonly string[] _oldNames;
	private readonly string _caption;
	private readonly string _description;
	private readonly BadgeType? _badgeType;
	/// <summary>
	/// Set from Name in its init accessor. A null name returns early there, so the hash stays 0.
	/// String hashes differ between processes, so this value only has meaning in memory.
	/// </summary>
	private readonly int _hashCode;
	private bool _visible = true;
	private bool _enabled = true;

	protected Option(string name,
		string caption,
		string description = null,
		BadgeType? badgeType = null,
		string[] oldNames = null) {
		Name = name;
		// A null list becomes empty, so callers can enumerate OldNames without a null check.
		_oldNames = oldNames ?? [];
		_caption = caption;
		_description = description;
		_badgeType = badgeType;
	}

	/// <summary>
	/// Name of the option, used for serialization and deserialization of config file.
	/// </summary>
	public string Name {
		get => _name;
		init {
			if (string.Equals(_name, value, StringComparison.Ordinal)) {
				return;
			}

			_name = value;
			OnPropertyChanged(nameof(Name));
			_hashCode = Name.GetHashCode();
		}
	}

	public string[] OldNames => _oldNames;

	/// <summary>
	///   Caption of the option, used for displaying in the UI.
	/// </summary>
	public string Caption => _caption;

	/// <summary>
	///   Description of the option, used for displaying in the UI.
	/// </summary>
	public string Description => _description;

	/// <summary>
	///   Badge type of the option, used for displaying in the UI.
	/// </summary>
	public BadgeType? BadgeType => _badgeType;

	/// <summary>
	///   Indicates whether the option can be saved to the config file.
	/// </summary>
	public virtual bool CanSave => false;

	/// <summary>
	/// Option is visible in the UI.
	/// </summary>
	public bool Visible {
		get => _visible;
		set {
			if (value == _visible) {
				return;
			}

			_visible = value;
			OnPropertyChanged(nameof(Visible));
		}
	}

	/// <summary>
	/// Option is enabled for editing.
	/// </summary>
	public bool Enabled {
		get => _enabled;
		set {
			if (value == _enabled) {
				return;
			}

			_enabled = value;
			OnPropertyChanged(nameof(Enabled));
		}
	}

	/// <summary>
	/// PropertyChanged event.
	/// </summary>
	public event PropertyChangedEventHandler PropertyChanged;

	/// <summary>
	/// Occurs when the value of the option changes.
	/// </summary>
	public event PropertyChangedEventHandler? ValueStringChanged;

	/// <summary>
	///   Abstract property to get or set the value of the option as a string.
	/// </summary>
	public abstract string ValueString { get; set; }

	/// <summary>
	/// Called to raise the PropertyChanged event.
	/// </summary>
	/// <param name="propertyName">The name of the changed property.</param>
	protected void OnPropertyChanged(string propertyName) =>
		PropertyChanged?.Invoke(this,
			new PropertyChangedEventArgs(propertyName));

	/// <summary>
	/// Passes Name as the property name, so one handler shared by many options can tell which
	/// option changed.
	/// </summary>
	protected void OnValueChanged() =>
		ValueStringChanged?.Invoke(this, new PropertyChangedEventArgs(Name));

	public override int GetHashCode() => _hashCode;

	public override bool Equals(object? obj) => Equals(obj as Option);

	public bool Equals(Option? item) =>
		item != null && _hashCode == item.GetHashCode();
}
