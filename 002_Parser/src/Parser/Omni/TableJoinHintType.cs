/*
 * Lists the join hints; there is no Invalid member, so the default value is Loop.
 */
namespace Parser.Omni;

public enum TableJoinHintType
{
    Loop = 0,
    Hash = 1,
    Merge = 2,
    Remote = 3,
    Replicate = 4,
    Redistribute = 5,
    Reduce = 6
}
