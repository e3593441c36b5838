/*
 * Lists cast target forms; Invalid (0) is distinct from None (1).
 */
namespace Parser.Omni
{
    public enum CastType
    {
        Invalid,
        None,
        RowType,
        Type
    }
}
