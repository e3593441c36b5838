/*
 * Clustering node of type Heap; it carries nothing beyond the base option type.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class HeapTableOption(Parser.Base.TextRange textRange) : ClusteringTableOption(Parser.TSQL.Base.ClusteringTableOptionType.Heap, textRange)
{
}
