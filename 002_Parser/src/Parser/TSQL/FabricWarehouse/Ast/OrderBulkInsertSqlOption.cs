/*
 * Node for the Order bulk-load option; its Values list of column sort orders starts empty.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class OrderBulkInsertSqlOption(Parser.Base.TextRange textRange) : BulkInsertSqlOption(Parser.TSQL.Base.BulkInsertOptionType.Order, textRange)
{
    public List<ColumnSortOrder> Values { get; set; } = [];
}
