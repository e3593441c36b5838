// Another accessor of the program's hidden strings (the Access and Advantage engines
// call it). Like StringResolver it decodes nothing: it returns a placeholder made from its argument
// alone ("#" + id, invariant culture).
using System.Globalization;

namespace Meta;

public static class StringLookup
{
    public static string GetString(int id) => "#" + id.ToString(CultureInfo.InvariantCulture);
}
