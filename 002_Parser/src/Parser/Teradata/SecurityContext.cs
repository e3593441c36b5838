/*
 * DEFINER or INVOKER security context; Invalid (0) is the default.
 */
namespace Parser.Teradata
{
    /// <summary>Security context reference (e.g. DEFINER or INVOKER).</summary>
    internal enum SecurityContext
    {
        Invalid,
        Definer,
        Invoker
    }
}
