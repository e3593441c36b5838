/*
 * Converts RANK between an Omni function call and the TSQL AstLeafNode, whose Body carries only
 * the OVER clause.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Context for translating TSQL <see cref="AstLeafNode"/> to Omni <see cref="SetFunctionExpression"/>
    /// </summary>
    internal Parser.Omni.Ast.SetFunctionExpression ConvertRankFunctionFromBase(AstLeafNode a)
    {
        // AstLeafNode stores no name, so RANK is rebuilt by name here, and the result is a general
        // aggregate-or-analytic call rather than a RankFunction node.
        var ret = new Parser.Omni.Ast.SetFunctionExpression(a.TextRange)
        {
            Type = Parser.Omni.SetFunctionExpressionType.AggregateOrAnalytic,
            Over = ToOmniOverClause(a.Body),
            Name = Parser.Omni.Ast.Identifier.Build("RANK"),
        };
        return ret;
    }

    /// <summary>
    /// Context for translating Omni <see cref="RankFunction"/> to TSQL <see cref="AstLeafNode"/>
    /// </summary>
    internal AstLeafNode ConvertRankFunctionToBase(RankFunction a)
    {
        var ret = new AstLeafNode(a.TextRange)
        {
            Body = ToBaseOverClause(a.Over),
        };

        return ret;
    }
}
