/*
 * Immutable record that holds an activation code, a machine string and a server response together.
 */
namespace Util.DesktopLicensing;

internal record LicenseStorage(string ActivationCode, string Machine, string Response);
