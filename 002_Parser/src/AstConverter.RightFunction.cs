/*
 * Converts RIGHT(string, count) both ways through BinaryOperatorNode, with the string as the left
 * operand and the character count as the right operand.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Context for translating TSQL <see cref="BinaryOperatorNode"/> to Omni <see cref="RightFunction"/>
    /// </summary>
    internal Parser.Omni.Ast.RightFunction ConvertRightFunctionFromBase(BinaryOperatorNode a)
    {
        // Operands are matched by position, so swapping them here would also require swapping them
        // in ConvertRightFunctionToBase.
        var ret = new Parser.Omni.Ast.RightFunction(a.TextRange)
        {
            CharExpression = ToOmniExpression(a.LeftOperand),
            NumChars = ToOmniExpression(a.RightOperand),
        };
        return ret;
    }

    /// <summary>
    /// Context for translating Omni <see cref="RightFunction"/> to TSQL <see cref="BinaryOperatorNode"/>
    /// </summary>
    internal BinaryOperatorNode ConvertRightFunctionToBase(RightFunction a)
    {
        var ret = new BinaryOperatorNode(a.TextRange)
        {
            LeftOperand = TranslateExpression(a.CharExpression),
            RightOperand = TranslateExpression(a.NumChars),
        };

        return ret;
    }
}
