/*
 * Counts how often each message text was added, and Add may be called concurrently. A total count
 * is kept beside the per-text counts. Enumeration yields one formatted line per distinct text.
 */
using System.Collections;
using System.Collections.Concurrent;
using System.Text.Json.Serialization;
using Util.Extensions;

namespace Util;

public class MessageCollection : IReadOnlyCollection<string>
{
    // No. nullable does not work because you can't add null to a ConcurrentDictionary<string, int>
    // This is why we use "warning" in case a null notification is added
    private readonly ConcurrentDictionary<string, int> _messages = new();
    private int _length = 0;
    public int Length 
    { 
        get { return _length; }
        private set { _length = value; }
    }
    [JsonIgnore]
    public int CountDistinct { get { return _messages.Count; } }
    public ConcurrentDictionary<string, int> Messages { get { return _messages; } }

    public void Add(string notification)
    {
        notification ??= "warning";
        // Length counts every Add, repeats included. Adding "a", "a", "b" gives Length 3 and
        // CountDistinct 2, with Messages holding a→2 and b→1.
        Interlocked.Increment(ref _length);

        _messages.AddOrUpdate(notification, 1, (key, counter) => counter + 1);
    }

    public void Add(IEnumerable<string> notifications)
    {
        notifications.ForEach(Add);
    }

    public void Clear()
    {
        this.Length = 0;
        _messages.Clear();
    }

    public IEnumerator<string> GetEnumerator()
    {
        // Each line is the count left-aligned in a six-character column, then the text. A count of
        // 2 for "disk full" reads "2     disk full".
        return _messages.Select(o => $"{o.Value,-6}{o.Key}").GetEnumerator();
    }

    IEnumerator IEnumerable.GetEnumerator()
    {
        return this.GetEnumerator();
    }

    /// <summary>
    /// Count reports the total number of adds, not the number of distinct texts.
    /// </summary>
    public int Count => this.Length;
}
