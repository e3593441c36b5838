/*
 * Lists conditional insert prefixes; Invalid (0) is distinct from None (3).
 */
namespace Parser.Omni
{
    public enum ConditionalInsertClausePrefixType
    {
        Invalid,
        All,
        First,
        None
    }
}
