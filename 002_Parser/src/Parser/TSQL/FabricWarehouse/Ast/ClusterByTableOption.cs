/*
 * Clustering node of type ClusterBy, holding column names as scalar expressions in a list that
 * starts empty.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class ClusterByTableOption(Parser.Base.TextRange textRange) : ClusteringTableOption(Parser.TSQL.Base.ClusteringTableOptionType.ClusterBy, textRange)
{
    public List<Parser.TSQL.Base.Ast.ScalarExpression> ColumnNames { get; set; } = [];
}
