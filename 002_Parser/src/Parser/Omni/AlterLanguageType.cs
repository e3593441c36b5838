/*
 * Lists alter-language actions, an owner change or a rename; Invalid is the default.
 */
namespace Parser.Omni
{
    public enum AlterLanguageType
    {
        Invalid,
        OwnerTo,
        Rename
    }
}
