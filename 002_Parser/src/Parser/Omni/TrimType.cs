/*
 * Says which end or ends a TRIM removes characters from; zero is Invalid.
 */
namespace Parser.Omni;

public enum TrimType
{
    Invalid = 0,
    Leading = 1,
    Trailing = 2,
    Both = 3
}
