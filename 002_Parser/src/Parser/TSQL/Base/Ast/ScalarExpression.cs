/*
 * Base of the scalar values that the warehouse dialect's option nodes (Parser.TSQL.FabricWarehouse.Ast:
 * bulk-load, clustering and ALTER TABLE options) hold; written from those callers.
 */
using Parser.Base;

namespace Parser.TSQL.Base.Ast;

public abstract class ScalarExpression(TextRange textRange) : AstNode(textRange)
{
}
