/*
 * The account screen (DravaTecAccountView), written from its callers: ApplicationViewModel builds it
 * once, calls Rebuild before showing it, and reaches code activation through ActivateFromAccount.
 * It shows the licence that AppState holds and lets the user enter another code or give this
 * machine's activation back; deactivation clears the cached licence and returns to the trial screen.
 */
using ReactiveUI;

namespace FullConvert.ViewModels;

public class DravaTecAccountViewModel : NotifyingModel
{
    private readonly ApplicationViewModel main;
    private string licenseKey;
    private string licenseOwner;
    private string licenseEmail;
    private string productEdition;
    private DateTime licenseExpiry;
    private bool isLicensed;
    private bool isTrial;
    private bool isSupportActive;

    public DravaTecAccountViewModel(ApplicationViewModel main)
    {
        this.main = main;
    }

    public string LicenseKey { get => licenseKey; private set => this.RaiseAndSetIfChanged(ref licenseKey, value); }

    public string LicenseOwner { get => licenseOwner; private set => this.RaiseAndSetIfChanged(ref licenseOwner, value); }

    public string LicenseEmail { get => licenseEmail; private set => this.RaiseAndSetIfChanged(ref licenseEmail, value); }

    public string ProductEdition { get => productEdition; private set => this.RaiseAndSetIfChanged(ref productEdition, value); }

    public DateTime LicenseExpiry { get => licenseExpiry; private set => this.RaiseAndSetIfChanged(ref licenseExpiry, value); }

    public bool IsLicensed { get => isLicensed; private set => this.RaiseAndSetIfChanged(ref isLicensed, value); }

    public bool IsTrial { get => isTrial; private set => this.RaiseAndSetIfChanged(ref isTrial, value); }

    public bool IsSupportActive { get => isSupportActive; private set => this.RaiseAndSetIfChanged(ref isSupportActive, value); }

    public void Rebuild()
    {
        LicenseKey = AppState.LicenseKey();
        LicenseOwner = AppState.LicenseOwner();
        LicenseEmail = AppState.LicenseEmail();
        ProductEdition = AppState.ProductEdition();
        LicenseExpiry = AppState.LicenseExpiry();
        IsLicensed = AppState.IsLicensed();
        IsTrial = AppState.IsRunning();
        IsSupportActive = AppState.IsSupportActive();
    }

    public void ActivateCode() => main.ActivateFromAccount();

    public async Task Deactivate()
    {
        if (!await main.Waiting.PromptAsync("Deactivate the licence on this machine?")) return;
        main.Waiting.Start();
        var result = await LicenseGateway.DeactivateLicenseAsync(LicenseKey);
        await main.Waiting.CheckResult(result);
        if (!result.Ok) return;
        LicenseGateway.ClearCache();
        LicenseGateway.ResetState();
        main.UpdateLicense();
        main.ShowTrial();
    }

    public void BuyLicense() => UpdateHelper.OpenContactPage();

    public void Back() => main.Back();
}
