/*
 * Option kinds of CREATE SEQUENCE, in paired forms such as MaxValue and NoMaxValue; Invalid (0) is
 * the default.
 */
namespace Parser.Teradata
{
    /// <summary>Sequence option type in CREATE SEQUENCE.</summary>
    internal enum SequenceOptionType
    {
        Invalid,
        StartWith,
        IncrementBy,
        MaxValue,
        NoMaxValue,
        MinValue,
        NoMinValue,
        Cycle,
        NoCycle
    }
}
