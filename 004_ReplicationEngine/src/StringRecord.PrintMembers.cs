/*
 * Writes the five name parts into a builder for ToString, each after a label fragment loaded from
 * resources.
 */
using System.Text;

public sealed partial class StringRecord
{
    protected bool AppendFields(StringBuilder builder)
    {
        builder.Append(ResourceStrings.GetString(-1948834680));
        // The object cast picks Append(object), which appends nothing for null, so a missing part
        // leaves only its label.
        builder.Append((object?)GetCatalog());

        builder.Append(ResourceStrings.GetString(-1948832429));
        builder.Append((object?)GetSchema());

        builder.Append(ResourceStrings.GetString(-1948834625));
        builder.Append((object?)GetTable());

        builder.Append(ResourceStrings.GetString(-1948834652));
        builder.Append((object?)GetColumn());

        builder.Append(ResourceStrings.GetString(-1948832583));
        builder.Append((object?)GetQualifier());

        return true;
    }
}
