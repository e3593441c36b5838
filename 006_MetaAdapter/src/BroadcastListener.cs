/*
 * Broadcasts a request datagram to a UDP port and gathers every reply that arrives before a
 * deadline. The deadline clock starts in the constructor, so CollectResponses should follow
 * construction promptly.
 */
#nullable enable

internal sealed class BroadcastListener : global::System.IDisposable
{
    private readonly int port;
    private readonly byte[] request;
    private readonly global::System.Net.Sockets.UdpClient udpClient;
    private readonly global::System.Threading.CancellationTokenSource cancellation;

    public BroadcastListener(int port, byte[] request, global::System.TimeSpan timeout)
    {
        this.port = port;
        this.request = request;
        // A 1000 ms receive timeout makes a blocked Receive throw each second, so the loop can
        // recheck cancellation.
        udpClient = new global::System.Net.Sockets.UdpClient { Client = { ReceiveTimeout = 1000 } };
        udpClient.Client.Bind(new global::System.Net.IPEndPoint(global::System.Net.IPAddress.Any, 0));
        udpClient.EnableBroadcast = true;
        cancellation = new global::System.Threading.CancellationTokenSource();
        // The deadline is 1.5 times the given timeout, so 2 seconds becomes 3.
        cancellation.CancelAfter(timeout * 1.5);
    }

    [global::Util.MethodBoundary.ExceptionHandling]
    public global::System.Collections.Generic.IEnumerable<string> CollectResponses()
    {
        global::System.Collections.Generic.List<string> resultList = new();
        var listenTask = new global::System.Threading.Tasks.Task(() =>
        {
            var localEp = new global::System.Net.IPEndPoint(global::System.Net.IPAddress.Any, 0);

            while (!cancellation.IsCancellationRequested)
            {
                try
                {
                    var data = udpClient.Receive(ref localEp);
                    resultList.Add(global::System.Text.Encoding.UTF8.GetString(data));
                }
                catch (global::System.Net.Sockets.SocketException ex)
                {
                    // Only code 10060 is swallowed; any other socket error propagates out of the
                    // task.
                    if (ex.ErrorCode != 10060)
                        throw;
                }
            }
        }, cancellation.Token);

        listenTask.Start();
        udpClient.Send(request, request.Length, new global::System.Net.IPEndPoint(global::System.Net.IPAddress.Broadcast, port));
        // Blocks until the deadline ends the loop, so the list is no longer written to when it is
        // returned.
        global::System.Threading.Tasks.Task.WaitAll(listenTask);
        return resultList;
    }

    public void Dispose()
    {
        this.udpClient?.Dispose();
        this.cancellation?.Dispose();
    }
}
