/*
 * Lists alias forms, an identifier or a string; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum AliasType
    {
        Invalid,
        Identifier,
        String
    }
}
