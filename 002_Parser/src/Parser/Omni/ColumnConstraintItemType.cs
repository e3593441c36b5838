/*
 * Lists the kinds of column constraint item; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum ColumnConstraintItemType
    {
        Invalid,
        Nullability,
        Default,
        Check,
        Identity,
        Unique,
        PrimaryKey,
        References
    }
}
