/*
 * Clustering node of type ColumnstoreIndex, with no members of its own.
 */
namespace Parser.TSQL.FabricWarehouse.Ast;

public class ColumnstoreIndexTableOption(Parser.Base.TextRange textRange) : ClusteringTableOption(Parser.TSQL.Base.ClusteringTableOptionType.ColumnstoreIndex, textRange)
{
}
