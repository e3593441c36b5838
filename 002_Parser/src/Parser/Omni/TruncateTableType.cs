/*
 * Says whether a truncate cascades or restricts; zero is Invalid, the default value.
 */
namespace Parser.Omni;

public enum TruncateTableType
{
    Invalid = 0,
    Cascade = 1,
    Restrict = 2
}
