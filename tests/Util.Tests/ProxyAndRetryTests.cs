/*
 * Checks that ConfigureProxy installs a proxy as HttpClient.DefaultProxy and sends its test
 * request through it, and that turning the settings off removes the proxy and its credentials. The
 * proxy tests run in the network collection because DefaultProxy is shared by the whole process.
 * It also checks that PolicyHelper's retry policies stop after three attempts and wait between
 * them, and that ExceptionHandling.OnException hands back an awaitable result for a method that
 * returns Task.
 */
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Text;
using MethodBoundaryAspect.Fody.Attributes;
using Util.MethodBoundary;
using Util.Proxy;
using Xunit;

namespace Util.Tests;

[Collection("network")]
public class ProxyTests
{
    [Fact]
    public async Task ConfigureProxy_SendsTheTestRequestThroughTheConfiguredProxy()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        var port = ((IPEndPoint)listener.LocalEndpoint).Port;
        try
        {
            // The test address is on an .invalid host, which cannot resolve, so the request only
            // reaches this listener by going through the proxy.
            Proxy.Proxy.ConfigureProxy(new ProxySettings($"http://127.0.0.1:{port}")
            {
                BypassOnLocal = false,
                TestUri = "http://proxy-probe.invalid/robots.txt",
            });

            using var client = await listener.AcceptTcpClientAsync().WaitAsync(TimeSpan.FromSeconds(10));
            var stream = client.GetStream();
            var buffer = new byte[1024];
            var n = await stream.ReadAsync(buffer);
            var requestLine = Encoding.ASCII.GetString(buffer, 0, n).Split("\r\n")[0];
            await stream.WriteAsync("HTTP/1.1 200 OK\r\nContent-Length: 0\r\nConnection: close\r\n\r\n"u8.ToArray());

            // A proxy receives the absolute URI in the request line, not only the path.
            Assert.Equal("GET http://proxy-probe.invalid/robots.txt HTTP/1.1", requestLine);
            Assert.IsType<WebProxy>(HttpClient.DefaultProxy);
            Assert.Equal(new Uri($"http://127.0.0.1:{port}"), ((WebProxy)HttpClient.DefaultProxy).Address);
        }
        finally
        {
            listener.Stop();
            using var probe = new LoopbackHttp();
            // Default settings undo the proxy for later tests; Next waits for that test request,
            // so the reset has run before the check after the finally block.
            Proxy.Proxy.ConfigureProxy(new ProxySettings { TestUri = probe.Prefix });
            probe.Next();
        }
        Assert.IsNotType<WebProxy>(HttpClient.DefaultProxy);
    }

    [Fact]
    public void ConfigureProxy_CredentialsForTheSystemProxy_AreGoneOnceSettingsAreOff()
    {
        using var probe = new LoopbackHttp();
        Proxy.Proxy.ConfigureProxy(new ProxySettings { UseSettings = true, Username = "user", Password = "secret", TestUri = probe.Prefix });
        // Each Next waits for the test request, so the second configuration has run before the
        // credentials are checked.
        probe.Next();
        Proxy.Proxy.ConfigureProxy(new ProxySettings { TestUri = probe.Prefix });
        probe.Next();

        Assert.Null(HttpClient.DefaultProxy.Credentials);
    }
}

public class PolicyHelperTests
{
    [Fact]
    public void Retry_RunsAgainAfterFailures_ThenGivesUpAfterTwoRetries()
    {
        var calls = 0;
        // Two failures, then success on the third call, which returns 3.
        var result = PolicyHelper.Retry.Execute(() => ++calls < 3 ? throw new IOException("busy") : calls);
        Assert.Equal(3, result);

        calls = 0;
        Assert.Throws<IOException>(() => PolicyHelper.Retry.Execute(() => { calls++; throw new IOException("down"); }));
        // One call plus two retries, after which the last IOException reaches the caller.
        Assert.Equal(3, calls);
    }

    [Fact]
    public async Task RetryAsync_WaitsBetweenAttempts()
    {
        var calls = 0;
        var watch = Stopwatch.StartNew();
        await PolicyHelper.RetryAsync.ExecuteAsync(() => ++calls < 3 ? throw new IOException("busy") : Task.CompletedTask);
        Assert.Equal(3, calls);
        // The two waits between three attempts must add up to at least 290 ms.
        Assert.True(watch.ElapsedMilliseconds >= 290, $"{watch.ElapsedMilliseconds} ms");
    }
}

public class ExceptionHandlingTests
{
    private static Task WriteFile() => Task.CompletedTask;

    [Fact]
    public async Task OnException_MethodReturningTask_GetsATaskTheCallerCanAwait()
    {
        // Only the method and its exception are set, as they would be when WriteFile had thrown.
        var args = new MethodExecutionArgs
        {
            Method = ((Func<Task>)WriteFile).Method,
            Exception = new IOException("disk full"),
        };

        new ExceptionHandling { LogException = false }.OnException(args);

        // Return means the exception is swallowed and ReturnValue goes to the caller instead.
        Assert.Equal(FlowBehavior.Return, args.FlowBehavior);
        // Since WriteFile returns Task, ReturnValue must be a Task the caller can await, not null.
        await Assert.IsAssignableFrom<Task>(args.ReturnValue);
    }
}
