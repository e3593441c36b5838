/*
 * Lists constraint state items, with each setting and its negation as separate values; Invalid (0)
 * is distinct from None (4).
 */
namespace Parser.Omni
{
    public enum ConstraintStateItemType
    {
        Invalid,
        Deferrable,
        Disable,
        Enable,
        None,
        NoRely,
        NotDeferrable,
        NoValidate,
        Rely,
        Validate
    }
}
