/*
 * One row of the recent-projects history that LogDatabase keeps: the project's name (its file), the
 * project type, a description and the time it was last used.
 */
public sealed class HistoryEntry
{
    private readonly DateTime date;

    public HistoryEntry(string name, string type, string description, DateTime date)
    {
        Name = name;
        Type = type;
        Description = description;
        this.date = date;
    }

    public string Name { get; }

    public string Type { get; }

    public string Description { get; }

    public DateTime GetDate() => date;

    /// <summary>The timestamp that LogDatabase writes.</summary>
    public DateTime GetTimestamp() => date;
}
