/*
 * Lists alter-type actions; Invalid is 0 and therefore the default.
 */
namespace Parser.Omni
{
    public enum AlterTypeType
    {
        Invalid,
        OwnerTo,
        Actions,
        AddValue,
        RenameAttribute,
        RenameTo,
        RenameValue,
        SetSchema,
    }
}
