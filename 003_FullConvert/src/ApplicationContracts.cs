/*
 * What the screens ask of the window that hosts them. ApplicationViewModel is the shell
 * (IApplicationShell, which ApplicationView also carries) and implements each of these;
 * DatabaseBrowserViewModel is a second IBrowserViewModel. A WaitingCaller gets its IsWaiting flag set
 * while its BusyIndicator (WaitingViewModel) runs.
 */
using System.Threading;
using ReactiveUI;

public interface IApplicationShell
{
}

public interface AppHost
{
}

public interface WaitingCaller
{
    bool IsWaiting { get; set; }
}

public interface IBrowserViewModel : WaitingCaller
{
    BusyIndicator Waiting { get; }

    void EndWaitingTo(ReactiveObject model);
}

public enum WaitingScreenMode
{
    Spinner,
    Icon,
    Donut
}

public interface BusyIndicator
{
    string Message { get; set; }

    string OfTotalWhat { get; set; }

    void Start(string message = "");

    void Start(string message, int count);

    void Start(string message, WaitingScreenMode waitingScreenMode);

    CancellationToken StartCancelable(string message = "", WaitingScreenMode waitingScreenMode = WaitingScreenMode.Spinner);

    void StepTo(string objName, int processed);

    void StepTo(int current, int total);

    void Done();

    Task CheckResult(Util.ResultTuple result);

    Task ShowErrorAsync(string message);

    Task ShowMessageAsync(string message, string link = null);

    Task ShowSuccessAsync(string message);

    Task<bool> PromptAsync(string question);
}
