/*
 * Lists build clause timings: Invalid is 0, Deferred is 1 and immediate is 2.
 */
namespace Parser.Omni
{
    public enum BuildClauseType
    {
        Invalid,
        Deferred,
        immediate
    }
}
