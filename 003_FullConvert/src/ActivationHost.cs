/*
 * What a screen that can change the licence or leave for another screen asks of its host, the
 * shell ApplicationViewModel.
 */
using ReactiveUI;

public interface ActivationHost : IBrowserViewModel
{
    AppSettingsStore Settings { get; }

    BusyIndicator Waiting { get; }

    void EndWaitingTo(ReactiveObject model);

    void Back();

    void UpdateLicense(bool calledFromAccount = true);

    void ShowCodeActivation(bool fromAccount = false);

    void ShowOverview();

    void ShowScreen(ReactiveObject screen);

    void ShowWelcome();
}
