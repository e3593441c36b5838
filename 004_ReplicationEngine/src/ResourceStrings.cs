/*
 * Accessor of the program's hidden strings. The text is not decoded here: each call
 * returns a placeholder made from its argument alone ("#" + id, invariant culture).
 */
using System.Globalization;

public static class ResourceStrings
{
    public static string GetString(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
}
