/*
 * Clustering node of type ClusteredIndex, holding per-column sort orders in a Columns list that
 * starts empty.
 */
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class ClusteredIndexTableOption(Parser.Base.TextRange textRange) : ClusteringTableOption(Parser.TSQL.Base.ClusteringTableOptionType.ClusteredIndex, textRange)
{
    public List<ColumnSortOrder> Columns { get; set; } = [];
}
