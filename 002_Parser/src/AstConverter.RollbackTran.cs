/*
 * Converts ROLLBACK TRANSACTION both ways through PrintStatement, whose Expression holds the
 * transaction name as an identifier; both methods must use that same property.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal Parser.Omni.Ast.RollbackTran ConvertRollbackTranFromBase(PrintStatement a)
    {
        return new Parser.Omni.Ast.RollbackTran(a.TextRange)
        {
            Transaction = ToOmniIdentifier(a.Expression),
        };
    }

    internal PrintStatement[] ConvertRollbackTranToBase(RollbackTran a)
    {
        var ret = new PrintStatement(a.TextRange)
        {
            Expression = ToTsqlIdentifier(a.Transaction),
        };

        return [ret];
    }
}
