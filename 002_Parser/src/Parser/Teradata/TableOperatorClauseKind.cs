/*
 * Clause kinds inside a table operator call; Invalid (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>Kind of table operator clause (ON/OUT/USING/EXECUTE MAP/PARAM).</summary>
    internal enum TableOperatorClauseKind
    {
        /// <summary>
        /// Invalid is 0, so default(TableOperatorClauseKind) matches no clause; On through Param
        /// hold 1 to 5.
        /// </summary>
        Invalid,
        /// <summary>Clause kind is "ON".</summary>
        On,
        /// <summary>Clause kind is "OUT".</summary>
        Out,
        /// <summary>Clause kind is "USING".</summary>
        Using,
        /// <summary>Clause kind is "EXECUTE MAP".</summary>
        ExecuteMap,
        /// <summary>Clause kind is "PARAM".</summary>
        Param
    }
}
