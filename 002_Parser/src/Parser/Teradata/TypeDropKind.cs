/*
 * Attribute or method removed from a type; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Type drop kind: attribute or method.</summary>
    internal enum TypeDropKind
    {
        Invalid,
        Attribute,
        Method
    }
}
