/*
 * Accessors for the program's hidden text. The text is not decoded: each
 * id gives a placeholder made from the id alone, "#" and the id in invariant culture, the same on
 * every call and distinct for each id.
 */
using System.Globalization;

public static class StringResources
{
    public static string GetString(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
}

public static class jd
{
    public static string eea(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
}
