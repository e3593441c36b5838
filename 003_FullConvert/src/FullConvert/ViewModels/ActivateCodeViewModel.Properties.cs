/*
 * The implementing halves of ActivateCodeViewModel's partial properties: each stores its value and
 * announces the property when the value changed.
 */
using ReactiveUI;

namespace FullConvert.ViewModels;

public partial class ActivateCodeViewModel
{
    /// <summary>
    /// Backing fields for the partial properties below. Writing one of them directly, instead of
    /// through its property, skips the change notification.
    /// </summary>
    private string? activationCodeValue;
    private bool calledFromAccountValue;
    private bool activatedValue;
    private string? problemValue;
    private bool isShowingManualValue;
    private bool requestCopiedValue;
    private bool requestSavedValue;
    private bool requestPageOpenedValue;
    private bool hasInternetAccessValue;

    /// <summary>
    /// RaiseAndSetIfChanged compares the old and new values with the type's default equality
    /// comparer, so assigning the same code again raises no PropertyChanged, and null is stored
    /// like any other value.
    /// </summary>
    public partial string? ActivationCode { get => activationCodeValue; set => this.RaiseAndSetIfChanged(ref activationCodeValue, value); }

    public partial bool CalledFromAccount { get => calledFromAccountValue; set => this.RaiseAndSetIfChanged(ref calledFromAccountValue, value); }

    /// <summary>
    /// Every bool property below works the same way: setting it to true twice raises the
    /// notification only once.
    /// </summary>
    public partial bool Activated { get => activatedValue; set => this.RaiseAndSetIfChanged(ref activatedValue, value); }

    public partial string? Problem { get => problemValue; set => this.RaiseAndSetIfChanged(ref problemValue, value); }

    public partial bool IsShowingManual { get => isShowingManualValue; set => this.RaiseAndSetIfChanged(ref isShowingManualValue, value); }

    public partial bool RequestCopied { get => requestCopiedValue; set => this.RaiseAndSetIfChanged(ref requestCopiedValue, value); }

    public partial bool RequestSaved { get => requestSavedValue; set => this.RaiseAndSetIfChanged(ref requestSavedValue, value); }

    public partial bool RequestPageOpened { get => requestPageOpenedValue; set => this.RaiseAndSetIfChanged(ref requestPageOpenedValue, value); }

    /// <summary>
    /// The value is stored before PropertyChanged is raised, so a handler that reads
    /// HasInternetAccess sees the new value.
    /// </summary>
    public partial bool HasInternetAccess { get => hasInternetAccessValue; set => this.RaiseAndSetIfChanged(ref hasInternetAccessValue, value); }
}
