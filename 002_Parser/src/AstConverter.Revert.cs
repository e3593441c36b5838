/*
 * Converts REVERT both ways through EmptyStatementNode, which carries nothing but the text range,
 * since REVERT has no operands.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal EmptyStatementNode[] ConvertRevertToBase(Revert a)
    {
        var ret = new EmptyStatementNode(a.TextRange);

        return [ret];
    }

    internal Parser.Omni.Ast.Revert ConvertRevertFromBase(EmptyStatementNode a)
    {
        var ret = new Parser.Omni.Ast.Revert(a.TextRange);

        return ret;
    }
}
