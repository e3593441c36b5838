/*
 * Lists alter-database actions; the only one besides the zero default Invalid is OwnerTo.
 */
namespace Parser.Omni
{
    public enum AlterDatabaseType
    {
        Invalid,
        OwnerTo
    }
}
