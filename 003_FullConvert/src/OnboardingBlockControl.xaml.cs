/*
 * Holds one wizard page: its WPF control, a notifying title, a flag for showing only the Next
 * button, and initialize and submit handlers. CommitAndRunNextAsync first writes any pending
 * text-box edit to its binding, then runs the submit handler. It turns the handler's outcome or
 * any exception into a ResultTuple.
 */
using System;
using System.Threading.Tasks;
using Util;

public sealed class WizardPage : NotifyingModel
{
	private readonly Func<Task<ResultTuple>> _submit;
	private readonly Func<System.Windows.Controls.UserControl, Task>? _initialize;
	private readonly System.Windows.Controls.UserControl _control;

	private string _nextButtonLabel;
	private bool _onlyNextButton;

	private WizardPage(string next, System.Windows.Controls.UserControl control)
	{
		Title = next;
		this._control = control;
	}

	public WizardPage(string next, System.Windows.Controls.UserControl control, Func<System.Windows.Controls.UserControl, Task> init, Func<Task<ResultTuple>> submit, bool onlyNextButton = false) : this(next, control)
	{
		_initialize = init;
		_submit = submit;
		OnlyNextButton = onlyNextButton;
	}

	public System.Windows.Controls.UserControl Control => _control;

	public string Title {
		get => _nextButtonLabel;
		set {
			// The comparison is ordinal, and assigning an equal value raises no notification.
			if (string.Equals(_nextButtonLabel, value, StringComparison.Ordinal)) return;
			_nextButtonLabel = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.Title);
		}
	}

	public bool OnlyNextButton {
		get => _onlyNextButton;
		set {
			if (_onlyNextButton == value) return;
			_onlyNextButton = value;
			NotifyPropertyChanged(PropertyChangedArgsCache.OnlyNextButton);
		}
	}

	public async Task<ResultTuple> CommitAndRunNextAsync()
	{
		try {
			// TextBox.Text bindings update their source on focus loss by default. The focused box
			// is flushed here so the submit handler sees its latest text.
			if (System.Windows.Input.Keyboard.FocusedElement is System.Windows.Controls.TextBox element) {
				element.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty)?.UpdateSource();
			}

			if (_submit != null) {
				return await _submit();
			}

			return ResultTuple.Success;
		} catch (Exception ex) {
			return ResultTuple.Failure(ex, "An unknown error occurred.");
		}
	}

	public void InvokePageHandler()
	{
		// The returned task is not awaited. This method returns once the handler first yields, and
		// the handler's errors are not observed here.
		_initialize?.Invoke(Control);
	}
}
