namespace Util.DesktopLicensing;

/// <summary>
/// A response with a status and its data.
/// </summary>
public record JsonResponse(string Status, string Data);
