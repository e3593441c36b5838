/*
 * Lists the attribute items when altering a type: add, drop or alter; Invalid is 0.
 */
namespace Parser.Omni
{
    public enum AlterTypeAttributeItemType
    {
        Invalid,
        AlterTypeAddAttributeItem,
        AlterTypeDropAttributeItem,
        AlterTypeAlterAttributeItem
    }
}
