/*
 * Lists the clauses a create-function statement can carry, 22 members after Invalid. Opposites
 * such as Leakproof and NotLeakproof, or Invoker and Definer, are separate values.
 */
namespace Parser.Omni
{
    public enum CreateFunctionItemType
    {
        Invalid,
        Language,
        Window,
        Transform,
        Immutable,
        Stable,
        Volatile,
        Leakproof,
        NotLeakproof,
        CalledOnNullInput,
        ReturnsNullOnNullInput,
        Strict,
        Invoker,
        Definer,
        ParallelRestricted,
        ParallelUnsafe,
        ParallelSafe,
        Cost,
        Rows,
        SetTo,
        SetEquality,
        SetFromCurrent,
        AsObjFile
    }
}
