/*
 * A single-part name held as a scalar value by the warehouse dialect's option nodes (a data source,
 * a format file, a terminator); written from those callers.
 */
using Parser.Base;

namespace Parser.TSQL.Base.Ast;

public class Identifier(TextRange textRange) : ScalarExpression(textRange)
{
    public string? Name { get; set; }

    public override string NodeName => nameof(Identifier);
}
