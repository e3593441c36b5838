/*
 * Sends mail through Mailer to the loopback SMTP server and checks the delivered subject, body and
 * recipients, then checks the failure messages for a missing sender and for a port with no server.
 * The class runs in the network collection, so it never overlaps other tests that use the loopback
 * listeners.
 */
using Util.Email;
using Xunit;

namespace Util.Tests;

[Collection("network")]
public class MailerTests
{
    [Fact]
    public async Task SendAsync_DeliversTheMessageToTheSmtpServer()
    {
        using var smtp = new LoopbackSmtp();
        // Both recipients are in one semicolon-separated string; each must become its own RCPT TO
        // command.
        var settings = new MailerSettings("ops@example.test; dev@example.test", "robot@example.test", "127.0.0.1", smtp.Port, false);

        var result = await Mailer.SendAsync(settings, "Run finished", "All tables copied");

        Assert.True(result.IsSuccess, result.Message);
        var message = await smtp.Message.Task.WaitAsync(TimeSpan.FromSeconds(10));
        Assert.Contains("Subject: Run finished", message);
        Assert.Contains("All tables copied", message);
        Assert.Contains(smtp.Commands, c => c.StartsWith("RCPT TO:<dev@example.test>", StringComparison.OrdinalIgnoreCase));
        Assert.Contains(smtp.Commands, c => c.StartsWith("RCPT TO:<ops@example.test>", StringComparison.OrdinalIgnoreCase));
    }

    [Fact]
    public async Task SendAsync_MissingSenderOrNoServer_FailsWithTheReason()
    {
        var noSender = await Mailer.SendAsync(new MailerSettings("a@example.test", "", "127.0.0.1", 25, false), "s", "b");
        Assert.False(noSender.IsSuccess);
        Assert.Equal("Sender address is required.", noSender.Message);

        // A port that nothing listens on, so the connection is refused.
        var closedPort = Helper.FreeTcpPort();
        var noServer = await Mailer.SendAsync(new MailerSettings("a@example.test", "b@example.test", "127.0.0.1", closedPort, false), "s", "b");
        Assert.False(noServer.IsSuccess);
        Assert.StartsWith("All have failed", noServer.Message);
    }
}
