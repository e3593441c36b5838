/*
 * Drives the activation screen. Online activation sends the code straight to the licensing
 * service. The manual path builds an installation request, saved to a file or copied to the
 * clipboard, and later applies a server response loaded from a file or pasted. The hardware
 * profile returned with the request is kept in a field because decoding needs it, so a request
 * must be prepared in this instance before a response can be applied. Each operation starts a
 * waiting state on the host, ends it in a finally block, and then reports success through
 * UpdateLicense once Activated is set.
 */
using System.IO;
using System.Reactive.Linq;
using System.Windows;
using ReactiveUI;
using Util;
using Util.DesktopLicensing;
using Util.Extensions;
using Util.Helpers;
using Util.Telemetry;
using Util.Telemetry.Events;

namespace FullConvert.ViewModels;

public partial class ActivateCodeViewModel : ViewModelBase
{
    private const string ACTIVATION_URL = "https://www.vendor.example/activate";
    private readonly ActivationHost application;
    private readonly ObservableAsPropertyHelper<bool> hasProblem;
    private readonly ObservableAsPropertyHelper<bool> fromAccountOrManual;

    public ActivateCodeViewModel(ActivationHost applicationViewModel, bool fromAccount)
    {
        application = applicationViewModel;
        CalledFromAccount = fromAccount;
        // HasProblem is true for any non-empty Problem, so the empty string set by Clear turns it
        // off. CalledFromAccountOrManual is true when either source flag is true, and both
        // recompute as those properties change.
        this.WhenAnyValue(model => model.Problem)
            .Select(x => !string.IsNullOrEmpty(x))
            .ToProperty(this, model => model.HasProblem, out hasProblem);
        this.WhenAnyValue(model => model.CalledFromAccount, model => model.IsShowingManual)
            .Select(x => x.Item1 || x.Item2)
            .ToProperty(this, model => model.CalledFromAccountOrManual, out fromAccountOrManual);
    }

    public partial string? ActivationCode { get; set; }

    public partial bool CalledFromAccount { get; set; }

    public partial bool Activated { get; set; }

    public partial string? Problem { get; set; }

    public partial bool IsShowingManual { get; set; }

    public partial bool RequestCopied { get; set; }

    public partial bool RequestSaved { get; set; }

    public partial bool RequestPageOpened { get; set; }

    public partial bool HasInternetAccess { get; set; }

    public bool HasProblem => hasProblem.Value;

    public bool CalledFromAccountOrManual => fromAccountOrManual.Value;

    /// <summary>
    /// Stays null until a request has been saved or copied in this instance, and ApplyResponse
    /// refuses to decode a response without it.
    /// </summary>
    private ReplicationRequest2? requestHardwareInfo;

    /// <summary>
    /// Resets the progress flags so each visit to the manual path starts unchecked, then asks the
    /// user whether they have internet access and stores the answer.
    /// </summary>
    public async Task ShowManual()
    {
        IsShowingManual = true;
        RequestCopied = false;
        RequestSaved = false;
        RequestPageOpened = false;
        HasInternetAccess = await application.Waiting.PromptAsync(MessagesString.ManualActivationHasInternetAccess);
    }

    public void HideManual() => IsShowingManual = false;

    /// <summary>
    /// Returns the request text and stores the hardware profile as a side effect. The waiting state
    /// ends even if building the request throws, and the exception reaches SaveRequest or
    /// CopyRequest, which show its message.
    /// </summary>
    private async Task<string?> PrepareRequestAsync()
    {
        try
        {
            application.Waiting.Start(MessagesString.CreatingInstallationRequest);
            var (request, hardwareInfo) = await MachineInfoCollector.ComputeMachineKeyAsync(ActivationCode);
            requestHardwareInfo = hardwareInfo;
            return request;
        }
        finally
        {
            application.EndWaitingTo(this);
        }
    }

    public async Task SaveRequest()
    {
        try
        {
            // A valid code on the clipboard fills an empty ActivationCode before validation. A
            // code the user has already typed is never overwritten.
            ApplyClipboardCodeIfAvailable();
            if (!await ValidateActivationCode()) return;
            
            var filename = "license.request";
            // When SaveFile reports false nothing is built or written; otherwise filename holds
            // the chosen path, starting from the suggested license.request.
            if (AppHelpers.SaveFile(ref filename, MessagesString.AllResponseFilesFilterString) == false) return;
            
            var request = await PrepareRequestAsync();
            await File.WriteAllTextAsync(filename!, request);
            
            var message = $""" 
                  {MessagesString.ActivationRequestWasSaved}{filename} 

                  {MessagesString.InstructionsForManualActivation}{ACTIVATION_URL}

                  {MessagesString.InstructionsForManualActivationKeepRequestFile}
                  """;
            AppHelpers.ShowMessage(message);
            // Set only after the file is written and the instructions are shown, so a failure
            // anywhere above leaves it false.
            RequestSaved = true;
        }
        catch (Exception e)
        {
            Helper.DebugLog(e, null, "SaveRequest");
            AppHelpers.ShowMessage(e.Message);
        }
    }

    public async Task CopyRequest()
    {
        try
        {
            ApplyClipboardCodeIfAvailable();
            if (!await ValidateActivationCode()) return;
            var request = await PrepareRequestAsync();
            Clipboard.SetText(request!);
            RequestCopied = true;
            await application.Waiting.ShowMessageAsync($"{MessagesString.ActivationRequestWasCopiedClipboard}{Environment.NewLine}{MessagesString.InstructionsForManualActivationStart}");
        }
        catch (Exception e)
        {
            Helper.DebugLog(e, null, "CopyRequest");
            AppHelpers.ShowMessage(e.Message);
        }
    }

    /// <summary>
    /// On a bad format the error dialog is shown and awaited before false is returned, and the
    /// callers then stop without building a request.
    /// </summary>
    private async Task<bool> ValidateActivationCode()
    {
        var isValid = LicenseInfo.IsValidActivationCodeFormat(ActivationCode);
        if (!isValid)
        {
            await application.Waiting.ShowErrorAsync(MessagesString.InvalidActivationCode);
        }

        return isValid;
    }

    private void ApplyClipboardCodeIfAvailable()
    {
        var text = Clipboard.GetText();
        if (string.IsNullOrEmpty(ActivationCode) && LicenseInfo.IsValidActivationCodeFormat(text))
            ActivationCode = text;
    }
    
    public void CopyUrlToClipboard()
    {
        Clipboard.SetText(ACTIVATION_URL);
        AppHelpers.ShowMessage($"{MessagesString.UrlToInstallationSitesWasCopiedToClipboard}{Environment.NewLine}{MessagesString.InstructionsForManualActivationStart}");
    }

    public void VisitActivationPage()
    {
        Helper.Www(ACTIVATION_URL);
        RequestPageOpened = true;
    }

    public void PasteResponse()
    {
        // Only plain text is read; ApplyResponse checks the response before using it.
        var serverResponse = Clipboard.GetText(TextDataFormat.Text);
        ApplyResponse(serverResponse);
    }

    private void ApplyResponse(string serverResponse)
    {
        // The response is checked before the waiting state starts, so this early return needs no
        // cleanup.
        if (!LicenseGateway.CheckServerResponse(serverResponse).Ok)
        {
            AppHelpers.ShowMessage(MessagesString.LicenseResponseBadOrCorruptSeeKnowledgeBase);
            return;
        }
        try
        {
            application.Waiting.Start(MessagesString.DecodingLicenseFile);
            // Without the profile from PrepareRequestAsync the response can't be decoded, so the
            // screen leaves manual mode and shows the problem instead.
            if (requestHardwareInfo == null)
            {
                Problem = "RequestHardwareInfo is null";
                HideManual();
                return;
            }

            var license = new LicenseInfo();
            license.DecodeServerResponse(serverResponse);
            // The activation is recorded before validity is checked, so a response that decodes to
            // an invalid license is recorded too.
            LicenseGateway.RecordLicenseActivation(license, true);

            if (license.IsValidToRun)
            {
                LicenseGateway.ResetState();
                Activated = true;
            }
            else
            {
                Problem = MessagesString.LicenseResponseInvalid;
                HideManual();
            }
        }
        finally
        {
            application.EndWaitingTo(this);
            // UpdateLicense runs only after the waiting state has ended, so the host never receives
            // it while the busy indicator is still showing.
            if (Activated) application.UpdateLicense(CalledFromAccount);
        }
    }

    public void LoadResponse()
    {
        var request = string.Empty;
        if (AppHelpers.OpenFile(ref request, MessagesString.AllResponseFilesFilterString) == false) return;

        // A path that does not exist ends silently, without a message.
        if (!File.Exists(request)) return;
        
        var serverResponse = File.ReadAllText(request);
        ApplyResponse(serverResponse);
    }

    public void Back()
    {
        application.Back();
    }
    
    public async Task ActivateAsync()
    {
        try
        {
            application.Waiting.Start(MessagesString.VerifyingActivationCode);

            // This check is inside the try, so the finally still ends the waiting state started
            // above.
            if (!LicenseInfo.IsValidActivationCodeFormat(ActivationCode))
            {
                Problem = MessagesString.InvalidActivationCode;
                return;
            }

            try
            {
                var activationResult = await LicenseInfo.ActivateAsync(ActivationCode);
                if (!activationResult.Ok)
                {
                    Problem = activationResult.ErrorMessage;
                    // Prefixes of the error text choose extra guidance. A signature failure also
                    // opens the activation page for offline activation, and a server-reported
                    // license problem asks the user to contact support. Any other error only sets
                    // Problem.
                    if (Problem.StartsWithSimple(MessagesString.ActivationSignatureVerificationFailed))
                    {
                        var msg = $"{MessagesString.ActivationSignatureWasNotValidatedNeedOfflineActivation}";
                        await application.Waiting.ShowErrorAsync(msg);
                        Helper.Www(ACTIVATION_URL);
                    }

                    if (Problem.StartsWithSimple(MessagesString.ServerReportedLicenseProblem))
                    {
                        var msg = $"{MessagesString.ServerReportedLicenseErrorContactSupport}";
                        await application.Waiting.ShowErrorAsync(msg);
                    }

                    return;
                }

                // On success the gateway state is reset and the application folders are prepared
                // before Activated becomes true and the finally notifies the host.
                LicenseGateway.ResetState();
                FileHelper.SetupApplicationFolders();
                Activated = true;
            }
            catch (Exception e)
            {
                // Unexpected exceptions are sent as license-error telemetry with the code, and
                // their message becomes the visible Problem.
                TelemetrySvc.Send(new LicenseErrorEvent(ActivationCode, false, e));
                Problem = e.Message;
            }
        }
        finally
        {
            application.EndWaitingTo(this);
            if (Activated) application.UpdateLicense(CalledFromAccount);
        }
    }

    /// <summary>
    /// Resets the code, result, problem and manual mode. The request progress flags and the stored
    /// hardware profile are left as they are.
    /// </summary>
    public void Clear()
    {
        ActivationCode = string.Empty;
        Activated = false;
        Problem = string.Empty;
        IsShowingManual = false;
    }
}
