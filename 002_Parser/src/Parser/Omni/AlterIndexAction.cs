/*
 * Lists alter-index actions: rebuild, reorganize or disable; Invalid is the zero default.
 */
namespace Parser.Omni
{
    public enum AlterIndexAction
    {
        Invalid,
        Rebuild,
        Reorganize,
        Disable
    }
}
