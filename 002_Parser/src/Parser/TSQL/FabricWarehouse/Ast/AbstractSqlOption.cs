/*
 * Base of the warehouse dialect's option nodes (bulk-load, clustering and ALTER TABLE options),
 * written from its subclasses. Each subclass fixes its kind through its own OptionType.
 */
using Parser.Base;

namespace Parser.TSQL.FabricWarehouse.Ast;

public abstract class AbstractSqlOption(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => GetType().Name;
}
