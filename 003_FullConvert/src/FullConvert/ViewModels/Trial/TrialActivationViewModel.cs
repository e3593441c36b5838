/*
 * Drives trial sign-up. The user's name, e-mail and opt-in flag are sent as query parameters to a
 * web page opened in the browser, and the clipboard is then polled every 300 ms until its text
 * changes. The changed text is treated as a server response and handed to ApplyResponse.
 * ApplyResponse checks and decodes it against requestHardwareInfo and records the license; when
 * the license is valid to run, it refreshes the application's license state and moves on to
 * onboarding. Manual paste, offline activation and code activation are other routes out of this
 * screen.
 */
using Flurl;
using ReactiveUI;
using System;
using System.Reactive.Linq;
using System.Text.Json.Serialization;
using System.Threading;
using System.Windows;
using FullConvert.Views.Trial;
using Util;
using Util.DesktopLicensing;
using Util.Extensions;

namespace FullConvert.ViewModels.Trial;

public class TrialActivationViewModel: ViewModelBase {
    private const string    SKU                 = "fc-ult";
    internal const string   LICENSING_SERVER    = "https://licensing.example";
    
    private string _firstName;
    private string _lastName;
    private string _email;
    private bool   _emailOptIn = true;
    
    private ReplicationRequest2 requestHardwareInfo;
    private string requestText;

    public TrialActivationViewModel(ApplicationViewModel main) {
        App = main;
        // Skip(1) drops the value WhenAnyValue emits on subscription, so the flags only change
        // once the user edits the e-mail. A valid address enables the trial and clears an earlier
        // failure flag, while an invalid one disables the trial but leaves the failure flag as it
        // was.
        this.WhenAnyValue(_ => _.Email)
            .Skip(1)
            .Subscribe(email => {
                           IsTrialEnabled = email.IsValidEmail();
                           if (IsTrialEnabled)
                               IsTrialFailed = false;
                       });
    }
    public string FirstName {
        get => _firstName;
        set {
            if (string.Equals(_firstName, value)) return;
            _firstName = value;
            OnPropertyChanged();
        }
    }
    public string LastName {
        get => _lastName;
        set {
            if (string.Equals(_lastName, value)) return;
            _lastName = value;
            OnPropertyChanged();
        }
    }
    public string Email {
        get => _email;
        set {
            if (string.Equals(_email, value)) return;
            _email = value;
            OnPropertyChanged();
        }
    }
    public bool EmailOptIn {
        get => _emailOptIn;
        set {
            if (_emailOptIn == value) return;
            _emailOptIn = value;
            OnPropertyChanged();
        }
    }
    /// <summary>
    /// The opt-in flag travels as the query value "1" or "0".
    /// </summary>
    private string EmailOptInData() => _emailOptIn ? "1" : "0";

    public ApplicationViewModel App { get; }
    public void GoToActivation() => App.ShowCodeActivation(false);
    public void BuyLicense() => UpdateHelper.OpenContactPage();
    /// <summary>
    /// Returns without error when no hardware profile is held or the server check fails, so
    /// unrelated clipboard text is ignored. The finally block always ends the waiting state for
    /// this screen, even if decoding or recording throws. Only after that does it fire the
    /// activation event, and only for a license that is valid to run.
    /// </summary>
    private void ApplyResponse(string serverResponse) {
        if (requestHardwareInfo == null) return;
        if (LicenseGateway.CheckServerResponse(serverResponse).Failed)
            return;

        var license = new LicenseInfo();
        try {
            App.Waiting.Start(StringResources.GetString(-1029267312));
            license.DecodeServerResponse(serverResponse);
            LicenseGateway.RecordLicenseActivation(license, false);
            if(license.IsValidToRun) {
                LicenseGateway.ResetState();
                App.UpdateLicense(true);
                App.Waiting.Done();
                App.ShowOnboarding();
            }
        } finally {
            App.EndWaitingTo(this);

            // only active when license was properly applied
            if(license.IsValidToRun)
                App.UpdateLicense(false);
        }
    }
    /// <summary>
    /// Starts the trial sign-up (Enter in the name and e-mail boxes): builds the machine-bound
    /// installation request, which has no activation code yet, keeps it and its hardware profile
    /// for ApplyResponse, and opens the licensing page with it.
    /// </summary>
    public async Task StartTrial() {
        if (!IsTrialEnabled) return;
        (requestText, requestHardwareInfo) = await MachineInfoCollector.ComputeMachineKeyAsync(string.Empty);
        OpenBrowser();
    }
    public void OpenBrowser() {
        Helper.Www(StringResources.GetString(-1029273880)
                  .AppendPathSegment(StringResources.GetString(-1029275387))
                  .SetQueryParams(new {
                                          info        = requestText,
                                          fn          = FirstName,
                                          ln          = LastName,
                                          email       = Email,
                                          sku         = SKU,
                                          emailOptIn  = EmailOptInData()
                                      }));
        // Clipboard text is captured before polling starts, so only a change made after the
        // browser opens counts as a response. The paste button becomes available at this same
        // point as a manual fallback.
        PasteEnabled = true;
        string oldClipboard = Clipboard.GetText(TextDataFormat.Text);

        IObservable<long> intervalObs = Observable.Interval(TimeSpan.FromMilliseconds(300));
        CancellationTokenSource cancellation = new CancellationTokenSource();

        // Each tick runs on the UI dispatcher because WPF clipboard access needs the UI thread.
        // The first text that differs from the captured one cancels the token, which ends the
        // subscription, and then that text is applied.
        intervalObs.Subscribe(_ => {
                                  System.Windows.Application.Current.Dispatcher.Invoke(() => {
                                                                                           string posibleLicense = Clipboard.GetText(TextDataFormat.Text);

                                                                                           if (!(oldClipboard.Equals(posibleLicense))) {
                                                                                               cancellation.Cancel();
                                                                                               cancellation.Dispose();

                                                                                               ApplyResponse(posibleLicense);
                                                                                           }
                                                                                       });
                              },
                              cancellation.Token);
    }
    /// <summary>
    /// Applies whatever text is on the clipboard right now, with the same checks as the polled
    /// path.
    /// </summary>
    public void PasteFromClipboard() {
        var license = Clipboard.GetText(TextDataFormat.Text);
        ApplyResponse(license);
    }
    private bool _isTrialEnabled;
    private bool _isTrialFailed;
    private bool _serverUnavailable = false;
    private bool _pasteEnabled;
    private TrialActivationView _activeView;

    public TrialActivationView ActiveView {
        get => _activeView;
        internal set {
            if (Equals(_activeView, value)) return;
            _activeView = value;
            OnPropertyChanged();
        }
    }

    public bool IsTrialEnabled {
        get => _isTrialEnabled;
        set {
            if (_isTrialEnabled == value) return;
            _isTrialEnabled = value;
            OnPropertyChanged();
        }
    }
    public bool IsTrialFailed {
        get => _isTrialFailed;
        set {
            if (_isTrialFailed == value) return;
            _isTrialFailed = value;
            OnPropertyChanged();
        }
    }

    public bool ServerUnavailable {
        get => _serverUnavailable;
        set {
            if (_serverUnavailable == value) return;
            _serverUnavailable = value;
            OnPropertyChanged();
        }
    }

    public bool PasteEnabled {
        get => _pasteEnabled;
        set {
            if (_pasteEnabled == value) return;
            _pasteEnabled = value;
            OnPropertyChanged();
        }
    }

    /// <summary>
    /// Opens the code activation screen without the browser step. BackToSignUp only clears the
    /// server-unavailable flag.
    /// </summary>
    public void ShowOfflineActivation() => App.MainContent = new ActivateCodeViewModel(App, false);
    public void BackToSignUp() => ServerUnavailable = false;

    /// <summary>
    /// Shape of a JSON reply with a status, an activation code and an error message, bound by
    /// explicit property names.
    /// </summary>
    public class JsonResponse {
        [JsonPropertyName("Status")]
        public string Status { get; set; }
        
        [JsonPropertyName("ActivationCode")]
        public string ActivationCode { get; set; }
        
        [JsonPropertyName("ErrorMessage")]
        public string ErrorMessage { get; set; }
    }
}
