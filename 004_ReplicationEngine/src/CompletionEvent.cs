/*
 * A trace line from a worker: the object it concerns and the message.
 * WorkItemExecutor.LogTrace makes one and ReplicationEvents.LogDiagnostic writes it to the debug log.
 */
public sealed class CompletionEvent(string source, string message)
{
    public string Source { get; } = source;

    public string GetMessage() => message;
}
