/*
 * Clustering node of type ColumnsIndexOrder, holding column names as scalar expressions in a list
 * that starts empty.
 */
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
namespace Parser.TSQL.FabricWarehouse.Ast;

public class ColumnstoreIndexOrderTableOption(Parser.Base.TextRange textRange) : ClusteringTableOption(Parser.TSQL.Base.ClusteringTableOptionType.ColumnsIndexOrder, textRange)
{
    public List<Parser.TSQL.Base.Ast.ScalarExpression> ColumnNames { get; set; } = [];

}
