/*
 * Keeps license data in one JSON file in the application directory. Saving writes the activation
 * code, MachineMd5 and server response. Fetching reads back only the response, and deleting
 * removes the file.
 */
using System.IO;
using System.Text.Json;
using Util.DesktopLicensing;
using Util.Extensions;
using Util.Helpers;

/// <summary>
/// Offline only mode. Stores license data as a JSON file in the application directory.
/// </summary>
internal sealed class FileLicenseCache(AssemblyIdentity identity) : LicenseCache(identity)
{
	/// <summary>
	/// The company from the assembly identity is part of the file name, so each company gets its
	/// own file.
	/// </summary>
	private readonly string _offlineResponseFile = $@"{FileHelper.AppDir}sb{identity.GetCompany()}account.json";

	bool OfflineFileExists() => File.Exists(_offlineResponseFile);

	/// <summary>
	/// Returns null when the file is missing or its JSON yields no object, and otherwise only the
	/// stored server response.
	/// </summary>
	internal override string? CacheFetch()
	{
		if (!OfflineFileExists())
			return null;

		var json = File.ReadAllText(_offlineResponseFile);
		var fileContent = json.FromJson<LicenseStorage>();

		return fileContent?.Response;
	}

	internal override void CacheSave(LicenseInfo licenseInfo)
	{
		// A blank activation code is rejected before anything touches disk, so an existing file
		// stays as it was.
		if (licenseInfo.ActivationCode.IsNullOrWhiteSpace())
			throw new ArgumentException("Cannot save license storage with an empty or whitespace activation code");

		var data = new LicenseStorage(licenseInfo.ActivationCode, licenseInfo.MachineMd5, licenseInfo.ServerResponse);
		
		File.WriteAllText(_offlineResponseFile, data.ToJson());
	}
	
	internal override void CacheDelete()
	{
		File.Delete(_offlineResponseFile);
	}
}
