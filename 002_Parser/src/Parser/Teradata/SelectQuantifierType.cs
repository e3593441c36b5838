/*
 * SELECT quantifier; None (0) is the default and differs from All (1).
 */
namespace Parser.Teradata
{
    /// <summary>Select quantifier: All, Distinct, or None.</summary>
    internal enum SelectQuantifierType
    {
        None,
        All,
        Distinct
    }
}
