/*
 * Lists the conditional predicates Deleting, Inserting and Updating; Invalid is the zero value.
 */
namespace Parser.Omni
{
    public enum ConditionalPredicateType
    {
        Invalid,
        Deleting,
        Inserting,
        Updating
    }
}
