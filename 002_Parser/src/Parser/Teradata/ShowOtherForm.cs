/*
 * SHOW forms with no type of their own; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Other SHOW statement form.</summary>
    internal enum ShowOtherForm
    {
        Invalid,
        File,
        ErrorTableFor,
        QueryLogging
    }
}
