/*
 * Runs Updater.CheckForUpdates against a loopback server returning fixed JSON and against a port
 * with no server. Each test sets the static ApiAddress and calls Setup with a license before
 * checking, then reads results from Updater's static properties.
 */
using Util.Update;
using Xunit;

namespace Util.Tests;

[Collection("network")]
public class UpdaterTests
{
    [Fact]
    public async Task CheckForUpdates_AsksTheServerWithTheLicenseAndReportsNewBuilds()
    {
        // The canned reply has builds_since 2, which the assertions expect to surface as an
        // available update and the "2 new versions available" text.
        using var server = new LoopbackHttp(_ => """{"latest_downloadable_version":"9.1","builds_since":2}""");
        Updater.ApiAddress = server.Prefix.TrimEnd('/');
        Updater.Setup("LIC-42");

        await Updater.CheckForUpdates();

        var request = server.Next();
        Assert.Equal("/license/check", request.Path);
        Assert.Contains("licenseCode=LIC-42", request.Query);
        Assert.Null(Updater.UpdateError);
        Assert.True(Updater.IsUpdateAvailable);
        Assert.True(Updater.IsMaintenanceExpired);
        Assert.StartsWith("2 new versions available", Updater.UpdateVersionInfo);
    }

    [Fact]
    public async Task CheckForUpdates_ServerDown_ReportsTheErrorAndNoUpdate()
    {
        // No server is started on this port, so the request fails.
        Updater.ApiAddress = $"http://127.0.0.1:{Helper.FreeTcpPort()}";
        Updater.Setup("LIC-42");

        await Updater.CheckForUpdates();

        Assert.NotNull(Updater.UpdateError);
        // The checking flag must be cleared even when the request fails.
        Assert.False(Updater.IsCheckingForUpdate);
    }
}
