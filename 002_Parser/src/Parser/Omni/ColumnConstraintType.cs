/*
 * Lists column constraint kinds in a different order from ColumnConstraintItemType, so their
 * numbers differ: Check is 5 here but 3 there.
 */
namespace Parser.Omni
{
    public enum ColumnConstraintType
    {
        Invalid,
        Nullability,
        Unique,
        PrimaryKey,
        Referential,
        Check,
        Default,
        Identity
    }
}
