/*
 * Lists the options an aggregate definition can carry, one member per option. Values are implicit,
 * counting up from Invalid at 0, so inserting a member shifts all later values.
 */
namespace Parser.Omni
{
    public enum AggregateFunctionOptionType
    {
        Invalid,
        Sspace,
        Finalfunc,
        Finalfunc_extra,
        Finalfunc_modify,
        Combinefunc,
        Serialfunc,
        Deserialfunc,
        Initcond,
        Msfunc,
        Minfunc,
        Mstype,
        Msspace,
        Mfinalfunc,
        Mfinalfunc_extra,
        Mfinalfunc_modify,
        Minitcond,
        Sortop,
        Parallel,
        Hypothetical
    }
}
