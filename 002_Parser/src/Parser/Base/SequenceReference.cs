/*
 * Holds one parsed sequence definition: schema, name, optional numeric options, cycle flag,
 * Origin, and source offsets.
 */
namespace Parser.Base
{
    public readonly record struct SequenceReference(
        string Schema,
        string Name,
        long? StartWith,
        long? IncrementBy,
        long? MinValue,
        long? MaxValue,
        long? CacheSize,
        bool Cycle,
        string Origin,
        int Offset,
        int EndOffset
    );
}
