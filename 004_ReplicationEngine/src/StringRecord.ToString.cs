/*
 * Renders a record as text in two forms. Describe interleaves resource fragments with the five
 * parts in one interpolated string, while ToString wraps the AppendFields output between resource
 * prefixes and a closing brace.
 */
using System.Text;

public sealed partial class StringRecord
{
    public string Describe()
    {
        return $"{ResourceStrings.GetString(-1948833886)}{GetCatalog()}{ResourceStrings.GetString(-1948833980)}{GetSchema()}{ResourceStrings.GetString(-1948833947)}{GetTable()}{ResourceStrings.GetString(-1948834046)}{GetColumn()}{ResourceStrings.GetString(-1948834595)}{GetQualifier()}{ResourceStrings.GetString(-1948834565)}";
    }

    public override string ToString()
    {
        var builder = new StringBuilder(ResourceStrings.GetString(-1948834662));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // AppendFields always returns true, so a space always comes before the brace.
        if (AppendFields(builder))
        {
            builder.Append(' ');
        }

        builder.Append('}');
        return builder.ToString();
    }
}
