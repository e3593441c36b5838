/*
 * The pair of a value and its typed companion (a column name and its position in
 * an INSERT column list) that TempTableRewriter and QueryTranslator build with Select((x, i) => ...)
 * and read with GetFirst/GetSecond; no file held it.
 */
internal sealed class TypedPair<TFirst, TSecond>(TFirst first, TSecond second)
{
    internal TFirst GetFirst() => first;

    internal TSecond GetSecond() => second;
}
