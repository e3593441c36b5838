/*
 * The half of LicenseInfo that reads a licence server's answer. DecodeServerResponse keeps the
 * answer as ServerResponse (what the licence cache stores) and fills the licence fields from the
 * XML that LicenseFacade.ParseXml decodes from it; an answer that does not decode leaves the licence
 * unverified. IsValidToRun holds only for a verified, unexpired licence that the server marked valid.
 * ActivateAsync asks the licence server through LicenseFacade.
 */
using System.Globalization;
using System.Xml;

namespace Util.DesktopLicensing;

public partial class LicenseInfo
{
    internal bool IsValidToRun => serverValidToRun && Verified && !Expired;

    internal static Task<ResultTuple> ActivateAsync(string activationCode) => LicenseFacade.ActivateAsync(activationCode);

    internal void DecodeServerResponse(string response)
    {
        ServerResponse = response;
        Verified = false;
        try
        {
            XmlElement root = LicenseFacade.ParseXml(response)?.DocumentElement;
            if (root == null)
                return;

            string Field(string name) => root[name]?.InnerText ?? string.Empty;
            bool Flag(string name) => bool.TryParse(Field(name), out bool value) && value;
            DateTime Date(string name) =>
                DateTime.TryParse(Field(name), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out DateTime value) ? value : DateTime.MinValue;

            App = Field(nameof(App));
            AppPretty = Field(nameof(AppPretty));
            AppName = Field(nameof(AppName));
            Sku = Field(nameof(Sku));
            LicenseName = Field(nameof(LicenseName));
            Licensee = Field(nameof(Licensee));
            LicenseeEmail = Field(nameof(LicenseeEmail));
            ActivationCode = Field(nameof(ActivationCode));
            MachineMd5 = Field(nameof(MachineMd5));
            Description = Field(nameof(Description));
            StrActivationReqTime = Field(nameof(StrActivationReqTime));
            Expires = Date(nameof(Expires));
            Maintenance = Date(nameof(Maintenance));
            IsTrial = Flag(nameof(IsTrial));
            Enabled = Flag(nameof(Enabled));
            OnlineStartupRequired = Flag(nameof(OnlineStartupRequired));
            serverValidToRun = Flag(nameof(IsValidToRun));
            Verified = true;
        }
        catch (Exception ex)
        {
            Helper.DebugLog(ex, null, nameof(DecodeServerResponse));
        }
    }
}
