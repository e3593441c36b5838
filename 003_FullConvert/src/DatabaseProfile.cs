/*
 * Holds the details of one database connection and joins them into one title string built from
 * resource fragments. It also stamps the time when the profile is constructed.
 */
using Util;

public sealed record DatabaseProfile
{
    public DatabaseProfile()
    {
        // An object initializer runs after this constructor, so a Timestamp set there replaces the
        // current time. A copy made with a with-expression keeps the original's value.
        Timestamp = Helper.DbDateTime(DateTime.Now, true);
    }

    public ModelDescriptor? Source { get; init; }
    public ModelDescriptor? Target { get; init; }
    public ModelDescriptor? Agent { get; init; }
    public ModelDescriptor? Session { get; init; }

    public string? Host { get; init; }
    public string? Database { get; init; }
    public string? Schema { get; init; }
    public string? Vendor { get; init; }
    public string? Edition { get; init; }
    public string? Timestamp { get; init; }

    public string BuildTitle(string comment)
    {
        string note;
        var target = Target?.Describe();
        var source = Source?.Describe();
        var agent = Agent?.Describe();
        var session = Session?.Describe();

        note = string.Empty;
        // A null comment throws here. A blank or whitespace-only comment leaves the note empty, so
        // its wrapper fragments never appear.
        if (comment.Trim().Length > 0)
            note = StringResources.GetString(-1029191050) + comment + StringResources.GetString(-1029191066);

        // Null fields and descriptors concatenate as empty text, so missing parts simply drop out
        // of the title.
        return StringResources.GetString(-1029191023) + Timestamp
             + StringResources.GetString(-1029190920) + Host
             + StringResources.GetString(-1029190941) + Schema
             + StringResources.GetString(-1029192443) + Database
             + StringResources.GetString(-1029192408) + Edition
             + StringResources.GetString(-1029192373) + Util.Helper.AssemblyFullVersion
             + StringResources.GetString(-1029192342) + note
             + StringResources.GetString(-1029192298) + source + target + agent + session
             + StringResources.GetString(-1029192312);
    }
}
