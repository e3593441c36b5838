/*
 * Says whether a subprogram is a member subprogram or a static one; zero is Invalid.
 */
namespace Parser.Omni;

public enum SubprogramType
{
    Invalid = 0,
    Member = 1,
    Static = 2
}
