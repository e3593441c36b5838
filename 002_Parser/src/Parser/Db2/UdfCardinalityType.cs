/*
 * Lists cardinality clause forms for a function; Invalid is the zero default.
 */
namespace Parser.Db2
{
    internal enum UdfCardinalityType
    {
        Invalid,
        Cardinality,
        CardinalityMultiplier,
    }
}
