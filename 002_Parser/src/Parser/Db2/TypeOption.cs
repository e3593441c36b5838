/*
 * Lists options a type definition can carry. Opposites such as Final and NotFinal are separate
 * values, and Invalid is 0.
 */
namespace Parser.Db2
{
    internal enum TypeOption
    {
        Invalid,
        CastRefAsSource,
        CastSourceAsRef,
        Final,
        InlineLength,
        Instantiable,
        ModeDb2Sql,
        NotFinal,
        NotInstantiable,
        RefUsing,
        WithFunctionAccess,
        WithoutComparisons
    }
}
