/*
 * Lists composite item parts, an attribute or an element; Invalid is the zero value.
 */
namespace Parser.Omni
{
    public enum CompositeItemPartType
    {
        Invalid,
        Attribute,
        Element
    }
}
