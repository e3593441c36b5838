/*
 * One column of the ORDER option of a bulk insert.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OrderedColumn(TextRange textRange) : AstNode(textRange)
{
    public override string NodeName => nameof(OrderedColumn);
}
