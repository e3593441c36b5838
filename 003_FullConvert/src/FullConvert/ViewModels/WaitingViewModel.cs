/*
 * Drives a status overlay: it holds the flags and texts a view binds to, and it reports changes
 * through its own PropertyChanged event. A Start overload or StartCancelable begins a busy state,
 * and Step or StepTo move the progress donut forward. CheckResult and the Show and Prompt methods
 * switch to a message panel and return a task that stays pending until Continue, Accept or Decline
 * runs. Every path sets the shared IsWaiting flag on the WaitingCaller passed to the constructor,
 * and the dismiss loop polls that flag. Most entry points call Clear first, so only one panel is
 * showing at a time.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reactive.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using Util;
using ReactiveUI;

namespace FullConvert.ViewModels;

public class WaitingViewModel : ViewModelBase2, INotifyPropertyChanged, BusyIndicator
{
    /// <summary>
    /// Holds the IsWaiting flag that WaitForUserToDismiss polls; every entry point sets it, and
    /// Continue, Accept and Decline clear it.
    /// </summary>
    private readonly WaitingCaller caller;
    /// <summary>
    /// Only Accept and Decline change this value, so every awaited dismissal returns the result of
    /// the most recent Accept or Decline.
    /// </summary>
    private bool promptAccepted;
    private bool inProgress;
    private bool isShowingSpinner;
    private bool isShowingDonut;
    private bool isShowingError;
    private bool isShowingInfo;
    private bool isShowingSuccess;
    private bool isShowingPrompt;
    private string waitingIcon;
    private string title;
    private int objectCount;
    private int objectsProcessed;
    private string ofTotalWhat;
    private List<ChartDatum> processingChartSeries;
    private string objectName;
    private string message;
    private string link;
    private string errorText;
    private CancellationTokenSource cancellationTokenSource;
    private bool canStop;

    public WaitingViewModel(WaitingCaller caller)
    {
        this.caller = caller;

        // InProgress is true exactly when none of the four message panels is showing. WhenAnyValue
        // also emits the current values when subscribed, so with all flags false the constructor
        // sets InProgress to true at once.
        this.WhenAnyValue(
            view => view.IsShowingError,
            view => view.IsShowingSuccess,
            view => view.IsShowingInfo,
            view => view.IsShowingPrompt,
            (error, success, info, prompt) => error || success || info || prompt)
           .Subscribe(
                x =>
                {
                    this.InProgress = !x;
                });
    }

    public event PropertyChangedEventHandler PropertyChanged;

    public void Start(string message = "")
    {
        this.Setup(message);
    }

    /// <summary>
    /// Passes this view model, the message and the delay (300 ms unless given) to a new
    /// DelayedWaiting; nothing in this view model changes here.
    /// </summary>
    public DelayedWaiting ShowDelayed(string message, int delayMilliseconds = 300)
    {
        return new DelayedWaiting(this, message, delayMilliseconds);
    }

    public void Start(FontAwesomeIcon icon, string message = "")
    {
        // Icon mode leaves both IsShowingSpinner and IsShowingDonut false, so the view shows only
        // WaitingIcon.
        this.Setup(message, WaitingScreenMode.Icon);
        this.WaitingIcon = FontAwesome.Name(icon);
    }

    public void Start(string message, int count)
    {
        this.Setup(message, WaitingScreenMode.Donut);
        // Setup has just set both counters to zero; this sets the total that the donut starts
        // from.
        this.ObjectCount = count;
        this.ObjectsProcessed = 0;
    }

    public void Start(string message, WaitingScreenMode waitingScreenMode)
    {
        this.Setup(message, waitingScreenMode);
    }

    /// <summary>
    /// Clear sets CanStop to false, so the CanStop assignment below must come after Clear, or a
    /// cancelable start would lose its flag.
    /// </summary>
    private void Setup(string message, WaitingScreenMode mode = WaitingScreenMode.Spinner, bool canStop = false)
    {
        this.Clear();
        this.Title = null;
        this.Message = message;
        this.ObjectName = null;
        this.OfTotalWhat = null;
        this.CanStop = canStop;
        this.ObjectCount = 0;
        this.ObjectsProcessed = 0;
        this.IsShowingSpinner = mode == WaitingScreenMode.Spinner;
        this.IsShowingDonut = mode == WaitingScreenMode.Donut;
        this.IsShowingInfo = this.IsShowingPrompt = this.IsShowingSuccess = this.IsShowingError = false;

        // Marks the overlay busy; Done, Continue, Accept or Decline must run later to clear this
        // flag.
        this.caller.IsWaiting = true;
    }

    public bool InProgress
    {
        get => this.inProgress;
        set
        {
            if (this.inProgress == value)
            {
                return;
            }

            this.inProgress = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.InProgress)));
        }
    }

    public bool IsShowingSpinner
    {
        get => this.isShowingSpinner;
        set
        {
            if (this.isShowingSpinner == value)
            {
                return;
            }

            this.isShowingSpinner = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.IsShowingSpinner)));
        }
    }

    public bool IsShowingDonut
    {
        get => this.isShowingDonut;
        set
        {
            if (this.isShowingDonut == value)
            {
                return;
            }

            this.isShowingDonut = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.IsShowingDonut)));
        }
    }

    public bool IsShowingError
    {
        get => this.isShowingError;
        set
        {
            if (this.isShowingError == value)
            {
                return;
            }

            this.isShowingError = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.IsShowingError)));
        }
    }

    public bool IsShowingInfo
    {
        get => this.isShowingInfo;
        set
        {
            if (this.isShowingInfo == value)
            {
                return;
            }

            this.isShowingInfo = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.IsShowingInfo)));
        }
    }

    public bool IsShowingSuccess
    {
        get => this.isShowingSuccess;
        set
        {
            if (this.isShowingSuccess == value)
            {
                return;
            }

            this.isShowingSuccess = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.IsShowingSuccess)));
        }
    }

    public bool IsShowingPrompt
    {
        get => this.isShowingPrompt;
        set
        {
            if (this.isShowingPrompt == value)
            {
                return;
            }

            this.isShowingPrompt = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.IsShowingPrompt)));
        }
    }

    public string WaitingIcon
    {
        get => this.waitingIcon;
        set
        {
            if (string.Equals(this.waitingIcon, value, StringComparison.Ordinal))
            {
                return;
            }

            this.waitingIcon = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.WaitingIcon)));
        }
    }

    public string Title
    {
        get => this.title;
        set
        {
            if (string.Equals(this.title, value, StringComparison.Ordinal))
            {
                return;
            }

            this.title = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.Title)));
        }
    }

    public int ObjectCount
    {
        get => this.objectCount;
        set
        {
            if (this.objectCount == value)
            {
                return;
            }

            this.objectCount = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.ObjectCount)));
        }
    }

    public int ObjectsProcessed
    {
        get => this.objectsProcessed;
        set
        {
            if (this.objectsProcessed == value)
            {
                return;
            }

            this.objectsProcessed = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.ObjectsProcessed)));
        }
    }

    public string OfTotalWhat
    {
        get => this.ofTotalWhat;
        set
        {
            if (string.Equals(this.ofTotalWhat, value, StringComparison.Ordinal))
            {
                return;
            }

            this.ofTotalWhat = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.OfTotalWhat)));
        }
    }

    /// <summary>
    /// Equals on a List compares references, so assigning a newly built list always raises the
    /// notification even when its numbers are unchanged.
    /// </summary>
    public List<ChartDatum> ProcessingChartSeries
    {
        get => this.processingChartSeries;
        set
        {
            if (Equals(this.processingChartSeries, value))
            {
                return;
            }

            this.processingChartSeries = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.ProcessingChartSeries)));
        }
    }

    public string ObjectName
    {
        get => this.objectName;
        set
        {
            if (string.Equals(this.objectName, value, StringComparison.Ordinal))
            {
                return;
            }

            this.objectName = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.ObjectName)));
        }
    }

    /// <summary>
    /// Ends the busy state only when no error, success or info panel is showing. When a panel is
    /// still waiting to be dismissed, IsWaiting stays true and its wait loop keeps running.
    /// </summary>
    public void Done()
    {
        if (!this.IsShowingError && !this.IsShowingSuccess && !this.IsShowingInfo)
        {
            this.caller.IsWaiting = false;
        }
    }

    /// <summary>
    /// Dismisses a shown message; the pending WaitForUserToDismiss loop sees IsWaiting become false
    /// on its next 100 ms poll and completes.
    /// </summary>
    public void Continue()
    {
        this.Clear();
        this.caller.IsWaiting = false;
    }

    /// <summary>
    /// Clear runs before promptAccepted is set and before IsWaiting is cleared, so the awaiting
    /// PromptAsync reads true once its loop ends.
    /// </summary>
    public void Accept()
    {
        this.Clear();
        this.promptAccepted = true;
        this.caller.IsWaiting = false;
    }

    public void Decline()
    {
        this.Clear();
        this.promptAccepted = false;
        this.caller.IsWaiting = false;
    }

    public string Message
    {
        get => this.message;
        set
        {
            if (string.Equals(this.message, value, StringComparison.Ordinal))
            {
                return;
            }

            this.message = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.Message)));
        }
    }

    /// <summary>
    /// Clear does not reset Link, so it keeps the last value given by CheckResult or
    /// ShowMessageAsync.
    /// </summary>
    public string Link
    {
        get => this.link;
        set
        {
            if (string.Equals(this.link, value, StringComparison.Ordinal))
            {
                return;
            }

            this.link = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.Link)));
        }
    }

    public void OpenLink()
    {
        Helper.Www(this.Link);
    }

    public void Step(string objName)
    {
        // The next count is computed before StepTo calls Clear, which zeroes ObjectsProcessed. For
        // example, with 4 processed this passes 5.
        this.StepTo(objName, this.ObjectsProcessed + 1);
    }

    public void StepTo(string objName, int processed)
    {
        var count = this.ObjectCount;
        this.Clear();
        this.ObjectCount = count;
        this.ObjectsProcessed = processed;
        this.ObjectName = objName;
        this.ProcessingChartSeries =
        [
            new ChartDatum("Processed", this.ObjectsProcessed),
            new ChartDatum("In Progress", this.ObjectCount - this.ObjectsProcessed)
        ];
        this.IsShowingDonut = true;
        this.caller.IsWaiting = true;
    }

    /// <summary>
    /// Unlike the other StepTo, this overload does not call Clear, so the message and panel flags
    /// stay as they are. For example, current 3 and total 10 give a chart of Processed 3 and In
    /// Progress 7.
    /// </summary>
    public void StepTo(int current, int total)
    {
        this.ObjectCount = total;
        this.ObjectsProcessed = current;
        this.ProcessingChartSeries =
        [
            new ChartDatum("Processed", this.ObjectsProcessed),
            new ChartDatum("In Progress", this.ObjectCount - this.ObjectsProcessed)
        ];
        this.IsShowingDonut = true;
        this.caller.IsWaiting = true;
    }

    /// <summary>
    /// Done runs first while the old flags still hold, so a busy state with no message showing ends
    /// before the result is shown.
    /// </summary>
    public Task CheckResult(ResultTuple result)
    {
        this.Done();
        this.Clear();
        this.ErrorText = result.ErrorMessage;
        this.Message = result.ErrorMessage;
        this.Link = result.Link;
        // A warning takes precedence over failure. Failed with a warning shows info only. Failed
        // without a warning shows the error. Not failed and no warning shows nothing and returns
        // an already completed task, so the caller does not wait.
        this.IsShowingError = result.Failed && !result.HasWarning();
        this.IsShowingInfo = result.HasWarning();

        return this.IsShowingError || this.IsShowingInfo ? this.WaitForUserToDismiss() : Task.CompletedTask;
    }

    public Task ShowErrorAsync(string message)
    {
        this.Clear();
        this.ErrorText = message;
        this.Message = message;
        this.IsShowingError = true;
        this.caller.IsWaiting = false;
        // WaitForUserToDismiss sets IsWaiting back to true straight away, so the returned task
        // stays pending until the user dismisses the error.
        return this.WaitForUserToDismiss();
    }

    public Task ShowMessageAsync(string message, string link = null)
    {
        this.Clear();
        this.ErrorText = message;
        this.Message = message;
        this.Link = link;
        this.IsShowingInfo = true;
        return this.WaitForUserToDismiss();
    }

    public Task ShowSuccessAsync(string message)
    {
        this.Clear();
        this.Message = message;
        this.IsShowingSuccess = true;
        this.caller.IsWaiting = false;
        return this.WaitForUserToDismiss();
    }

    public string ErrorText
    {
        get => this.errorText;
        set
        {
            if (string.Equals(this.errorText, value, StringComparison.Ordinal))
            {
                return;
            }

            this.errorText = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.ErrorText)));
        }
    }

    public Task<bool> PromptAsync(string question)
    {
        this.Clear();
        this.Message = question;
        this.IsShowingPrompt = true;
        // The bool result comes from promptAccepted once Accept or Decline clears IsWaiting.
        return this.WaitForUserToDismiss();
    }

    /// <summary>
    /// Resets all panel flags, CanStop, texts, counters and the chart data. It does not touch
    /// Title, WaitingIcon, Link or IsWaiting.
    /// </summary>
    public void Clear()
    {
        this.IsShowingSuccess = false;
        this.IsShowingError = false;
        this.IsShowingInfo = false;
        this.IsShowingPrompt = false;
        this.IsShowingSpinner = false;
        this.IsShowingDonut = false;
        this.CanStop = false;

        this.ErrorText = null;
        this.Message = null;
        this.ObjectName = null;
        this.ObjectCount = 0;
        this.ObjectsProcessed = 0;
        this.ProcessingChartSeries = null;
    }

    /// <summary>
    /// Polls every 100 ms on the calling context rather than blocking, and finishes once any code
    /// sets IsWaiting to false. The Task and Task&lt;bool&gt; results of the Show and Prompt
    /// methods all come from this loop.
    /// </summary>
    private async Task<bool> WaitForUserToDismiss()
    {
        this.caller.IsWaiting = true;
        while (this.caller.IsWaiting)
        {
            await Task.Delay(100);
        }

        return this.promptAccepted;
    }

    public bool CanStop
    {
        get => this.canStop;
        set
        {
            if (this.canStop == value)
            {
                return;
            }

            this.canStop = value;
            this.RaisePropertyChanged(new PropertyChangedEventArgs(nameof(this.CanStop)));
        }
    }

    /// <summary>
    /// Cancel(true) lets an exception from the first registered callback propagate at once, and in
    /// that case Done does not run. Otherwise Done hides the busy state unless a message panel is
    /// showing.
    /// </summary>
    public void Stop()
    {
        this.cancellationTokenSource.Cancel(true);
        this.Done();
    }

    /// <summary>
    /// Setup runs with canStop set to true, so the view can offer Stop. The previous source is
    /// disposed before a new one replaces it, so each call hands out a fresh token, and Stop
    /// cancels only the latest one.
    /// </summary>
    public CancellationToken StartCancelable(string message = "", WaitingScreenMode waitingScreenMode = WaitingScreenMode.Spinner)
    {
        this.Setup(message, waitingScreenMode, true);
        this.cancellationTokenSource?.Dispose();
        this.cancellationTokenSource = new CancellationTokenSource();
        return this.cancellationTokenSource.Token;
    }

    private void InProgress_OnPropertyChanged(bool x) => this.InProgress = !x;

    /// <summary>
    /// The null-conditional invoke makes raising a change a no-op when nothing is subscribed.
    /// </summary>
    protected void RaisePropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        this.PropertyChanged?.Invoke(this, eventArgs);
    }
}
