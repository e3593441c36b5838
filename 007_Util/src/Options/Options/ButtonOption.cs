/*
 * Option whose ValueString is button text and which carries a click action. CanSave stays false,
 * and a text change raises PropertyChanged before ValueStringChanged, the reverse of the order in
 * OptionValue.
 */
namespace Util.Options.Options;

public class ButtonOption : Option {
	private string _text;
	private Action? _onButtonClick;

	public ButtonOption(string name, string caption) : base(name, caption) { }

	public override string ValueString {
		get => _text;
		set {
			if (string.Equals(_text, value, StringComparison.Ordinal)) {
				return;
			}

			_text = value;
			OnPropertyChanged(nameof(ValueString));
			OnValueChanged();
		}
	}

	public Action? OnButtonClick {
		get => _onButtonClick;
		set {
			if (Equals(_onButtonClick, value)) {
				return;
			}

			_onButtonClick = value;
			OnPropertyChanged(nameof(OnButtonClick));
		}
	}
}
