/*
 * Lists column property item kinds; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum ColumnPropertiesItemType
    {
        Invalid,
        LobStorage,
        NestedTable,
        Object,
        Varray,
        Xml
    }
}
