/*
 * Lists the kinds of table constraint, with Default among them; zero is Invalid, the default
 * value.
 */
namespace Parser.Omni;

public enum TableConstraintType
{
    Invalid = 0,
    Unique = 1,
    PrimaryKey = 2,
    Check = 3,
    ForeignKey = 4,
    Default = 5
}
