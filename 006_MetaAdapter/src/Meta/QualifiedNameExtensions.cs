/*
 * Null-safe emptiness checks for QualifiedName, annotated so the compiler treats the value as
 * non-null after a passing check, plus a shortcut that wraps a string as a name.
 */
namespace Meta;

public static class QualifiedNameExtensions
{
    public static bool IsNullOrEmpty([System.Diagnostics.CodeAnalysis.NotNullWhen(false)] this QualifiedName? item)
    {
        return item == null || item.IsEmpty();
    }
    public static bool HasContent([System.Diagnostics.CodeAnalysis.NotNullWhen(true)] this QualifiedName? item)
    {
        return ! item.IsNullOrEmpty();
    }

    public static QualifiedName AsQualified(this string name)
    {
        return new(name, false);
    }
}
