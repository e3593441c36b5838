/*
 * Converts an Omni REPLACE call into a TSQL standard function call with three arguments.
 */
using Parser.Omni;
using Parser.Omni.Ast;

internal partial class AstConverter
{
    internal SqlExpression ConvertReplaceFunctionToBase(ReplaceFunction a)
    {
        // A null Replace is filled with a LiteralFactory string literal, so three arguments are
        // always passed.
        var expressions = new Expression[]
        {
            a.Expression,
            a.Search,
            a.Replace ?? LiteralFactory.CreateString(a.TextRange),
        };

        return ToInternalStandardFunction(StandardFunctionExpression.Build("REPLACE", expressions));
    }
}
