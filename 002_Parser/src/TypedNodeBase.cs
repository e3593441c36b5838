/*
 * Base of the T-SQL expression nodes that hold typed child slots (clauses, predicates, column
 * definitions); it adds nothing to SqlExpression but the range constructor.
 */
using Parser.Base;

internal abstract class TypedNodeBase : SqlExpression
{
    protected TypedNodeBase(TextRange range) : base(range)
    {
    }
}
