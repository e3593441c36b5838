/*
 * Accessor of the hidden node-name strings. The program's own text is not decoded here: each id
 * gives a placeholder made from the id alone ("#" + id), the same on every call.
 */
using System.Globalization;

namespace Parser.Base;

public static class NodeNameProvider
{
    public static string GetString(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
}
