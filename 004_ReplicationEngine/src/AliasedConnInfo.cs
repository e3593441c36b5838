/*
 * A ConnInfo record that also carries an init-only alias string.
 */
using Meta;

public sealed record AliasedConnInfo : ConnInfo
{
    public AliasedConnInfo()
    {
    }
    public AliasedConnInfo(ConnInfo connInfo, string alias)
        : base(connInfo)
    {
        Alias = alias;
    }
    public string Alias { get; init; }
}
