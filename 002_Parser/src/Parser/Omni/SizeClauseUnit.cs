/*
 * Lists the unit suffixes of a size clause, each named by one letter; zero is Invalid.
 */
namespace Parser.Omni;

public enum SizeClauseUnit
{
    Invalid = 0,
    E = 1,
    G = 2,
    K = 3,
    M = 4,
    P = 5,
    T = 6
}
