/*
 * Temporal qualifier on a statement; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Temporal qualifier kind: invalid, current, nonsequenced, or sequenced.</summary>
    internal enum TemporalQualifierKind
    {
        Invalid,
        Current,
        Nonsequenced,
        Sequenced
    }
}
