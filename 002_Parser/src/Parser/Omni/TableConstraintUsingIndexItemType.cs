/*
 * Invalid is 2, not zero, so a value that was never assigned defaults to PrimaryKey rather than to
 * Invalid.
 */
namespace Parser.Omni;

public enum TableConstraintUsingIndexItemType
{
    PrimaryKey = 0,
    Unique = 1,
    Invalid = 2
}
