/*
 * Typed option whose Value and ValueString stay in sync. Either setter applies the optional
 * Transform, re-serializes through the subclass converters, and raises ValueStringChanged only
 * when the string form actually changes.
 */
namespace Util.Options.Model;

/// <summary>
///   Base class for provider's configurations.
/// </summary>
public abstract class OptionValue<T> : Option {
	private T _value;

	private string? _valueString;

	private readonly Func<T, T>? _transform;

	protected OptionValue(string name,
		string caption,
		T defauleValue,
		string? description = null,
		BadgeType? badgeType = null,
		string[] oldNames = null) : base(name,
		caption,
		description,
		badgeType,
		oldNames) {
		DefaultValue = defauleValue;
		_value = defauleValue;
		// Calls the subclass override before the subclass constructor body runs and before any
		// Transform initializer, so the default is never transformed and the override cannot rely
		// on subclass state.
		_valueString = ToValueString(_value);
	}

	/// <summary>
	/// Raw value of the option.
	/// </summary>
	public T Value {
		get => _value;
		set {
			if (Equals(Value, value)) {
				return;
			}

			_value = Transform is not null ? Transform(value) : value;
			var str = ToValueString(_value);
			// Example: Transform clamps to 100 and Value is already 100. Setting 150 stores 100,
			// leaves the string unchanged, and raises only the PropertyChanged event for Value.
			if (_valueString != str) {
				_valueString = str;
				OnValueChanged();
				OnPropertyChanged(nameof(ValueString));
			}

			OnPropertyChanged(nameof(Value));
		}
	}

	/// <summary>
	/// Value of the option as an string.
	/// </summary>
	public override string? ValueString {
		get => _valueString;
		set {
			if (string.Equals(_valueString, value, StringComparison.Ordinal)) {
				return;
			}

			if (_valueString != value) {
				_value = FromValueString(value);
				if (Transform is not null) {
					_value = Transform(_value);
				}

				// Stores the re-serialized form rather than the assigned text, so BoolOption turns
				// "true" into "True". This path never raises PropertyChanged for Value.
				var str = ToValueString(_value);
				if (_valueString != str) {
					_valueString = str;
					OnValueChanged();
					OnPropertyChanged(nameof(ValueString));
				}
			}
		}
	}

	public Func<T, T>? Transform {
		get => _transform;
		init {
			if (Equals(_transform, value)) {
				return;
			}

			_transform = value;
			OnPropertyChanged(nameof(Transform));
		}
	}

	public T DefaultValue { get; }

	public override bool CanSave => true;

	/// <summary>
	///   Converts the option to a string.
	/// </summary>
	/// <param name="item">The item to convert.</param>
	/// <returns>The string representation of the option.</returns>
	protected abstract string ToValueString(T item);

	/// <summary>
	///   Converts the string back to a value of the option.
	/// </summary>
	/// <param name="item">The string to convert.</param>
	/// <returns>The value of the option.</returns>
	protected abstract T FromValueString(string? item);
}
