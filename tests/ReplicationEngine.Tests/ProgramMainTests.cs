using System.Net;
using System.Net.Sockets;
using System.Text;
using Util;
using Util.DesktopLicensing;
using Xunit;

namespace ReplicationEngine.Tests;

/// <summary>
/// The console program's start, run through Program.Main. The three runs go in one test in the
/// order a user would meet them: a missing argument, a switch without its value, then a
/// well-formed command line with an activation code on a machine with no licence.
/// </summary>
[Collection("Program")]
public class ProgramMainTests
{
    [Fact]
    public async Task Main_RefusesBadArgumentsWithHelp_AndRunsNothingWithoutALicence()
    {
        var (noArguments, noArgumentsOutput) = RunMain();
        Assert.Equal((int)ReturnCode.InvalidArguments, noArguments);
        Assert.Contains("Use the FullConvert GUI to configure this project.", noArgumentsOutput);

        var (malformed, malformedOutput) = RunMain("--tables");
        Assert.Equal((int)ReturnCode.InvalidArguments, malformed);
        Assert.Contains("Use the FullConvert GUI to configure this project.", malformedOutput);

        // The licence server is a setting, pointed here at a listener on this machine that refuses. (On
        // Linux activation stops earlier: the machine key needs WMI, so no request is sent.)
        using var server = new TcpListener(IPAddress.Loopback, 0);
        server.Start();
        var refusing = RefuseLicenceRequestsAsync(server);
        LicenseInfo.LicensingServer = $"http://127.0.0.1:{((IPEndPoint)server.LocalEndpoint).Port}/";

        string project = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".project");
        var (unlicensed, unlicensedOutput) = RunMain(project, "--activate", "#-1948829455");
        Assert.Equal((int)ReturnCode.InvalidLicense, unlicensed);
        Assert.Contains("Invalid license or activation key.", unlicensedOutput);
        Assert.DoesNotContain("Replication finished", unlicensedOutput);

        server.Stop();
        await refusing;
    }

    private static (int Code, string Output) RunMain(params string[] args)
    {
        // Each run starts as a new process would, with nothing parsed yet.
        Program._arguments = new ProjectOverrideSettings();
        var previous = Console.Out;
        var output = new StringWriter();
        Console.SetOut(output);
        try
        {
            return (Program.Main(args), output.ToString());
        }
        finally
        {
            Console.SetOut(previous);
        }
    }

    /// <summary>Answers every request with the licence server's refusal.</summary>
    private static async Task RefuseLicenceRequestsAsync(TcpListener server)
    {
        const string body = "{\"Status\":\"Refused\",\"Data\":\"No matching license found.\"}";
        try
        {
            while (true)
            {
                using var client = await server.AcceptTcpClientAsync();
                var stream = client.GetStream();
                var buffer = new byte[8192];
                _ = await stream.ReadAsync(buffer);
                var answer = $"HTTP/1.1 200 OK\r\nContent-Type: application/json\r\nContent-Length: {Encoding.UTF8.GetByteCount(body)}\r\nConnection: close\r\n\r\n{body}";
                await stream.WriteAsync(Encoding.UTF8.GetBytes(answer));
            }
        }
        catch (Exception)
        {
            // The listener was stopped by the test.
        }
    }
}
