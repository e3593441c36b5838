/*
 * Talks to a licensing server and keeps its reply in a local cache whose storage subclasses supply
 * through three abstract members. RunActionAsync checks the code's format, computes a machine key,
 * posts it to a URL built from the action, host company and code, and decodes a successful reply
 * into LicenseInfo. ActivateAsync and RefreshLicenseAsync build on it, saving or deactivating by
 * the reply. A separate static chain compresses, encrypts and Base64-encodes payloads with one key
 * shared by every instance.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using System.Xml;
using Flurl.Http;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.Security;
using Util;
using Util.DesktopLicensing;
using Util.Extensions;

/// <summary>Handles license activation and restoring with the server.</summary>
internal abstract class LicenseCache
{
    private readonly AssemblyIdentity host;

    /// <summary>Retrieves cached value from local system.</summary>
    internal abstract string CacheFetch();
    /// <summary>Stores the specified value in local cache.</summary>
    internal abstract void CacheSave(LicenseInfo info);
    /// <summary>Deletes an existing cache if any.</summary>
    internal abstract void CacheDelete();

    protected LicenseCache(AssemblyIdentity host) => this.host = host;

    /// <summary>
    /// The key for Encrypt and Decrypt is the UTF-8 bytes of this resource string, so encoded
    /// payloads only decode with the same string.
    /// </summary>
    private static readonly string MagicString = ResourceStrings.GetString(-1948827681);
    private static readonly byte[] MagicBytes = Encoding.UTF8.GetBytes(MagicString);

    internal AssemblyIdentity GetHost() => host;

    internal async Task<ResultTuple> DeactivateAsync(string code)
    {
        // Only a code equal to AppState.GetVersionText() is accepted; anything else throws before
        // the server is contacted.
        if (code != AppState.GetVersionText())
        {
            throw new ArgumentException(ResourceStrings.GetString(-1948829684));
        }

        // The server result is returned, but the cache and flags are cleared whatever it says.
        var (_, result, _) = await RunActionAsync(code.Trim(), LicensingAction.Deactivate);
        CacheDelete();
        AppState.ResetFlags();
        return result;
    }

    internal async Task<ResultTuple> ActivateAsync(string code)
    {
        if (string.IsNullOrEmpty(code))
        {
            return ResultTuple.Failure("Coulnd't continue, no license key given", "Check your license key");
        }

        // The Info action also reports whether the process must stop: true when the code format is
        // wrong or the server replies without Success status.
        var (shouldExit, check, info) = await RunActionAsync(code.Trim(), LicensingAction.Info);
        if (shouldExit)
        {
            await DeactivateAsync(code);
            Process.GetCurrentProcess().Kill();
        }

        if (check.Ok)
        {
            // The reply is cached before any checks, so it is kept even when this call then fails;
            // checks run Verified, Expired, then IsValidToRun.
            CacheSave(info);
            if (!info.Verified)
            {
                return ResultTuple.Failure(ResourceStrings.GetString(-1948828007), "Check your license key");
            }

            if (info.Expired)
            {
                return ResultTuple.Failure(ResourceStrings.GetString(-1948827992), "Check your license key");
            }

            return info.IsValidToRun
                ? ResultTuple.Success
                : ResultTuple.Failure(ResourceStrings.GetString(-1948828052), "Check your license key");
        }

        return check;
    }

    internal static string EncodePayload(string text)
    {
        // Text goes UTF-8, deflate, encrypt (IV prefixed), Base64, then is wrapped between two
        // resource strings.
        byte[] compressed = Compressor.Deflate(Encoding.UTF8.GetBytes(text));
        string encoded = Convert.ToBase64String(Encrypt(MagicBytes, compressed));
        return ResourceStrings.GetString(-1948827658) + encoded + ResourceStrings.GetString(-1948827758);
    }

    private static string DecodePayload(string text)
    {
        // Removes both resource strings wherever they occur and trims before Base64 decoding, then
        // decrypts and inflates to get the text back.
        byte[] data = Convert.FromBase64String(text.Replace(ResourceStrings.GetString(-1948827732), string.Empty)
                                                   .Replace(ResourceStrings.GetString(-1948827825), string.Empty)
                                                   .Trim());
        byte[] inflated = Compressor.Inflate(Decrypt(MagicBytes, data));
        return Encoding.UTF8.GetString(inflated);
    }

    public static byte[] Encrypt(byte[] key, byte[] data)
    {
        // A fresh random 16-byte IV per call, written before the ciphertext so Decrypt can recover
        // it.
        byte[] iv = RandomNumberGenerator.GetBytes(16);
        var parameters = new ParametersWithIV(ParameterUtilities.CreateKeyParameter(ResourceStrings.GetString(-1948810998), key), iv);
        IBufferedCipher cipher = CipherUtilities.GetCipher(ResourceStrings.GetString(-1948827800));
        cipher.Init(true, parameters);
        byte[] encrypted = cipher.DoFinal(data);
        var stream = new MemoryStream();
        stream.Write(iv, 0, 16);
        stream.Write(encrypted, 0, encrypted.Length);
        stream.Position = 0L;
        return stream.ToArray();
    }

    public static byte[] Decrypt(byte[] key, byte[] data)
    {
        // The first 16 bytes are taken as the IV and the rest as ciphertext; data shorter than 16
        // bytes throws on the range.
        var parameters = new ParametersWithIV(ParameterUtilities.CreateKeyParameter(ResourceStrings.GetString(-1948810998), key), data[..16]);
        IBufferedCipher cipher = CipherUtilities.GetCipher(ResourceStrings.GetString(-1948827800));
        cipher.Init(false, parameters);
        return cipher.DoFinal(data[16..]);
    }

    /// <summary>
    /// Returns (shouldExit, result, info); info is non-null only on success, and shouldExit is true
    /// only for a bad code format or a reply whose status is not Success.
    /// </summary>
    internal async Task<(bool, ResultTuple, LicenseInfo)> RunActionAsync(string code, LicensingAction action)
    {
        if (!LicenseInfo.IsValidActivationCodeFormat(code))
        {
            return (true, ResultTuple.Failure("Actiavtion code doesn't have the correct format.", "Coulnd't activate"), null);
        }

        try
        {
            // An action outside these three makes the switch throw, which the outer catch turns
            // into a failure with shouldExit false.
            string actionPath = action switch
            {
                LicensingAction.Activate => ResourceStrings.GetString(-1948829299),
                LicensingAction.Deactivate => ResourceStrings.GetString(-1948829252),
                LicensingAction.Info => ResourceStrings.GetString(-1948829267),
            };
            string machineKey = (await MachineInfoCollector.ComputeMachineKeyAsync(code)).Item1;
            try
            {
                var path = $"{LicenseInfo.LicensingServer}{ResourceStrings.GetString(-1948829277)}{actionPath}{ResourceStrings.GetString(-1948829353)}{GetHost().GetCompany()}{ResourceStrings.GetString(-1948829353)}{code}";
                var responseAction = await path.PostJsonAsync(new Holder<string>(machineKey))
                                               .ReceiveString();
                var jsonResponse = responseAction.FromJson<JsonResponse>();
                if (jsonResponse?.Status == "Success")
                {
                    var tempInfo = new LicenseInfo();
                    tempInfo.DecodeServerResponse(jsonResponse.Data);
                    return (false, ResultTuple.Success, tempInfo);
                }

                // A null parse result gives the fallback message; either way the caller is told to
                // exit.
                return (true, ResultTuple.Failure(jsonResponse?.Data ?? "Couldn't reach server", "Coulnd't activate"), null);
            }
            catch (Exception ex)
            {
                // Network and parse errors are reported without requesting exit, so an unreachable
                // server does not kill the process.
                return (false, ResultTuple.Failure("Coulnd't activate. Reason: " + ex.Message, ex, "Coulnd't activate"), null);
            }
        }
        catch (Exception ex)
        {
            return (false, ResultTuple.Failure(ex, "Coulnd't activate"), null);
        }
    }

    internal async Task<LicenseInfo> RefreshLicenseAsync(string code)
    {
        var (shouldExit, check, info) = await RunActionAsync(code, LicensingAction.Info);
        if (shouldExit)
        {
            await DeactivateAsync(code);
            Process.GetCurrentProcess().Kill();
        }

        if (!check.Ok)
        {
            // Every failure path of RunActionAsync carries null info, so failure returns null
            // here.
            return info;
        }

        if (!info.IsValidToRun)
        {
            await DeactivateAsync(info.ActivationCode);
        }
        else
        {
            CacheSave(info);
        }

        // Reached for both valid and invalid replies, so the active license reflects what the
        // server last said.
        LicenseInfo.BuildActiveLicense(info);
        return info;
    }

    internal static XmlDocument ParseXml(string text)
    {
        string xmlDecoded = DecodePayload(text);
        var xmlDoc = new XmlDocument();
        xmlDoc.LoadXml(xmlDecoded);
        return xmlDoc;
    }

    /// <summary>Attempts to load license info from local cache when app starts.</summary>
    internal void LoadCachedLicense()
    {
        // Only cached replies that decode as Verified become the active license; otherwise nothing
        // changes and no server call is made.
        string cache = CacheFetch();
        if (cache.HasContent())
        {
            var tempInfo = new LicenseInfo();
            tempInfo.DecodeServerResponse(cache);
            if (tempInfo.Verified)
            {
                LicenseInfo.BuildActiveLicense(tempInfo);
            }
        }
    }
}
