/*
 * One column name of a column list (ColumnList3.Names, and the Items of the Db2 node that holds a list of them).
 */
using Parser.Base;

internal sealed class ColumnReference : AstNode
{
    public ColumnReference(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(ColumnReference);
}
