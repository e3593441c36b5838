/*
 * Gives the with, without or unstated truncation count; NotSpecified is a real value, separate
 * from Invalid at zero.
 */
namespace Parser.Omni;

public enum TruncationCountType
{
    Invalid = 0,
    NotSpecified = 1,
    With = 2,
    Without = 3
}
