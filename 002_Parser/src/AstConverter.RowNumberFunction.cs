/*
 * Converts ROW_NUMBER between an Omni function call and the TSQL AliasedNode, whose Body carries
 * only the OVER clause.
 */
using Parser.Omni.Ast;

internal partial class AstConverter
{
    /// <summary>
    /// Context for translating TSQL <see cref="AliasedNode"/> to Omni <see cref="SetFunctionExpression"/>
    /// </summary>
    internal Parser.Omni.Ast.SetFunctionExpression ConvertRowNumberFunctionFromBase(AliasedNode a)
    {
        // AliasedNode stores no name, so ROW_NUMBER is rebuilt by name here, and the result is a
        // general aggregate-or-analytic call rather than a RowNumberFunction node.
        var ret = new Parser.Omni.Ast.SetFunctionExpression(a.TextRange)
        {
            Type = Parser.Omni.SetFunctionExpressionType.AggregateOrAnalytic,
            Over = ToOmniOverClause(a.Body),
            Name = Parser.Omni.Ast.Identifier.Build("ROW_NUMBER"),
        };
        return ret;
    }

    /// <summary>
    /// Context for translating Omni <see cref="RowNumberFunction"/> to TSQL <see cref="AliasedNode"/>
    /// </summary>
    internal AliasedNode ConvertRowNumberFunctionToBase(RowNumberFunction a)
    {
        var ret = new AliasedNode(a.TextRange)
        {
            Body = ToBaseOverClause(a.Over),
        };

        return ret;
    }
}
