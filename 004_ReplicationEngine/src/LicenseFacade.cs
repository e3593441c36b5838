/*
 * Passes license operations to one shared LicenseCache and sends telemetry for saves and
 * deactivations. Initialize must run first, because every instance call uses the stored cache.
 */
using Util;
using Util.DesktopLicensing;
using Util.Telemetry;
using Util.Telemetry.Events;

internal static class LicenseFacade
{
	/// <summary>
	/// This stays null until Initialize runs, so earlier calls throw.
	/// </summary>
	private static LicenseCache LC = null!;

	internal static void Initialize(LicenseCache lic)
	{
		LC = lic;
		LC.LoadCachedLicense();
	}

	internal static System.Xml.XmlDocument? ParseXml(string path)
	{
		return LicenseCache.ParseXml(path);
	}

	internal static string ReadCachedValue(string data)
	{
		// Returns the result of the static LicenseCache.EncodePayload. It needs no initialized
		// cache.
		return LicenseCache.EncodePayload(data);
	}

	internal static void SaveLicense(LicenseInfo r, bool fromFile)
	{
		// Which telemetry event is sent depends on IsValidToRun. The license is saved to the cache
		// in both cases.
		if (r.IsValidToRun)
		{
			TelemetrySvc.Send(new LicenseActivateEvent(r.ActivationCode, fromFile, r.IsValidToRun));
		}
		else
		{
			TelemetrySvc.Send(new LicenseErrorEvent(r.ActivationCode, fromFile, "Invalid on activation"));
		}

		LC.CacheSave(r);
	}

	internal static void ClearLicenseCache()
	{
		LC.CacheDelete();
	}

	internal static AssemblyIdentity GetCachedLicense()
	{
		return LC.GetHost();
	}

	internal static void ResetLicense()
	{
		LC.LoadCachedLicense();
	}

	internal static Task<(bool UpdatedCache, ResultTuple Result, LicenseInfo License)> RunLicensingActionAsync(
		string activationCodeOrFilePath, LicensingAction a)
	{
		return LC.RunActionAsync(activationCodeOrFilePath, a);
	}

	internal static Task<LicenseInfo?> GetLicenseInfoAsync(string ac)
	{
		return LC.RefreshLicenseAsync(ac);
	}

	internal static Task<ResultTuple> ActivateAsync(string ac)
	{
		return LC.ActivateAsync(ac);
	}

	internal static Task<ResultTuple> DeactivateAsync(string ac)
	{
		// The event is sent before the deactivation runs, whatever its outcome.
		TelemetrySvc.Send(new LicenseDeactivateEvent(ac));
		return LC.DeactivateAsync(ac);
	}
}
