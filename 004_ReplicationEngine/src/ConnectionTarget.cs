/*
 * Holds the five parts of a connection location, host, port, database, schema and table, as
 * nullable strings set one by one, with the port kept as text and never parsed.
 * FormatQualifiedPath joins them in that order between fixed resource strings, and PrintMembers
 * writes the same parts with different labels for ToString.
 */
using System.Text;

public sealed record ConnectionTarget
{
    private string? host;

    private string? port;

    private string? database;

    private string? schema;

    private string? table;

    public string? GetHost() => host;

    public void SetHost(string? value) => host = value;

    public string? GetPort() => port;

    public void SetPort(string? value) => port = value;

    public string? GetDatabase() => database;

    public void SetDatabase(string? value) => database = value;

    public string? GetSchema() => schema;

    public void SetSchema(string? value) => schema = value;

    public string? GetTable() => table;

    public void SetTable(string? value) => table = value;

    /// <summary>
    /// Interpolating a null part inserts an empty string, so an unset host or table leaves its
    /// neighbouring separators side by side.
    /// </summary>
    public string FormatQualifiedPath()
        => $"{ResourceStrings.GetString(-1948832645)}{GetHost()}{ResourceStrings.GetString(-1948832744)}{GetPort()}{ResourceStrings.GetString(-1948832716)}{GetDatabase()}{ResourceStrings.GetString(-1948832300)}{GetSchema()}{ResourceStrings.GetString(-1948832261)}{GetTable()}{ResourceStrings.GetString(-1948832365)}";

    private bool PrintMembers(StringBuilder builder)
    {
        builder.Append(ResourceStrings.GetString(-1948832351));
        builder.Append(GetHost());
        builder.Append(ResourceStrings.GetString(-1948832429));
        builder.Append(GetPort());
        builder.Append(ResourceStrings.GetString(-1948799659));
        builder.Append(GetDatabase());
        builder.Append(ResourceStrings.GetString(-1948832389));
        builder.Append(GetSchema());
        builder.Append(ResourceStrings.GetString(-1948832414));
        builder.Append(GetTable());
        return true;
    }
}
