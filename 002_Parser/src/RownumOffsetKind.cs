/*
 * How a ROWNUM condition in a WHERE clause filters rows, as AstConverter's ROWNUM-to-TOP rewrite
 * classifies it: NotOffset for a condition that is kept as written, AllRows for one that holds for
 * every row (dropped), ZeroRows for one that holds for no row (the WHERE becomes 1 = 0).
 */
internal enum RownumOffsetKind
{
    NotOffset,
    AllRows,
    ZeroRows,
}
