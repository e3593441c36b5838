/*
 * Converts RETURN statements both ways through SingleExpressionStatement, whose Expression holds
 * the returned value.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Context for translating Omni <see cref="Return"/> to TSQL <see cref="SingleExpressionStatement"/>
    /// </summary>
    internal SingleExpressionStatement[] ConvertReturnToBase(Return a)
    {
        var ret = new SingleExpressionStatement(a.TextRange)
        {
            Expression = TranslateExpression(a.Value),
        };

        // The TSQL side is returned as a one-element array, the same shape as the other ToBase
        // statement converters here.
        return [ret];
    }

    /// <summary>
    /// Context for translating TSQL <see cref="SingleExpressionStatement"/> to Omni <see cref="Return"/>
    /// </summary>
    internal Return ConvertReturnFromBase(SingleExpressionStatement a)
    {
        var ret = new Return(a.TextRange)
        {
            Value = ToOmniExpression(a.Expression),
        };

        return ret;
    }
}
