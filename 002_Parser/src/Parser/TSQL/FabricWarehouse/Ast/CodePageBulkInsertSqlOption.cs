/*
 * Node for the CodePage bulk-load option; its optional Value is an Identifier.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class CodePageBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.CodePage, textRange)
{
    public Identifier? Value { get; set; }
}
