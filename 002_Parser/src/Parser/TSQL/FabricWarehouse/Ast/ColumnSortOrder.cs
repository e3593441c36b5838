/*
 * One column of an ORDER or clustered-index column list of the option nodes, with its sort
 * direction.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class ColumnSortOrder(TextRange textRange) : AstNode(textRange)
{
    public Identifier? Column { get; set; }

    public bool Descending { get; set; }

    public override string NodeName => nameof(ColumnSortOrder);
}
