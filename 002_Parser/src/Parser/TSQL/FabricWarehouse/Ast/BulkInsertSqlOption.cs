/*
 * Base of the bulk-load option nodes; the constructor fixes the option kind, which each subclass
 * passes as a constant.
 */
using Parser.Base;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType optionType, TextRange textRange) : AbstractSqlOption(textRange)
{
    public Parser.TSQL.Base.BulkInsertOptionType OptionType { get; } = optionType;
}
