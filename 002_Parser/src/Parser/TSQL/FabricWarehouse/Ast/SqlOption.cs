/*
 * An option of a given kind with nothing beyond its kind, as listed in AlterTableSqlOption.Options.
 */
using Parser.Base;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class SqlOption<T>(T optionType, TextRange textRange) : AbstractSqlOption(textRange)
{
    public T OptionType { get; } = optionType;
}
