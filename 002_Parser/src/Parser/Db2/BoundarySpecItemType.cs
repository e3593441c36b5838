/*
 * Forms a partition boundary value can take: a constant expression, MINVALUE or MAXVALUE.
 */
namespace Parser.Db2;

internal enum BoundarySpecItemType
{
    Invalid,
    ConstantExpression,
    MaxValue,
    MinValue
}
