/*
 * Scope of a SET statement; None (0) is the default value.
 */
namespace Parser.Teradata
{
    /// <summary>SET statement scope: SESSION or TRANSACTION.</summary>
    internal enum SetStatementScope
    {
        None,
        Session,
        Transaction
    }
}
