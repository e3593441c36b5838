/*
 * Lists the join kinds, covering inner, outer, natural and APPLY forms; zero is Invalid.
 */
namespace Parser.Omni;

public enum TableJoinType
{
    Invalid = 0,
    Inner = 1,
    LeftOuter = 2,
    RightOuter = 3,
    FullOuter = 4,
    Natural = 5,
    NaturalLeft = 6,
    NaturalRight = 7,
    CrossApply = 8,
    OuterApply = 9
}
