/*
 * ExpressionPair: the two Omni arguments of a NULLIF that RewriteNullIf passes by reference to
 * BuildArgumentCall (inside the converter it stands for this pair, not for the T-SQL node of the
 * same name). Then the upper-case names of the built-in functions that return the current date and time, which
 * IsDateTimeFunctionName recognises (written from that caller). InPredicateBuilder builds the
 * "expression IN ('a', 'b', ...)" tests of BuildSearchedCaseFromArgument over one expression and
 * text range. SplitConjuncts lists the operands of a chain of ANDs, left to right. The
 * ToOmniOrderByClause overload reads back the WITHIN GROUP ordering of STRING_AGG, which the
 * T-SQL side keeps as a plain expression list (ascending, as it was written there).
 */
internal partial class AstConverter
{
    private struct ExpressionPair
    {
        internal Parser.Omni.Ast.Expression First;
        internal Parser.Omni.Ast.Expression Second;
    }

    private protected const string BuiltInFunctionGetDate = "GETDATE";
    private protected const string BuiltInFunctionGetUtcDate = "GETUTCDATE";
    private protected const string BuiltInFunctionGetDateTimeOffset = "GETDATETIMEOFFSET";
    private protected const string BuiltInFunctionSysDateTime = "SYSDATETIME";
    private protected const string BuiltInFunctionSysUtcDateTime = "SYSUTCDATETIME";
    private protected const string BuiltInFunctionSysDateTimeOffset = "SYSDATETIMEOFFSET";
    private protected const string BuiltInFunctionCurrentTimestamp = "CURRENT_TIMESTAMP";

    private struct InPredicateBuilder
    {
        internal Parser.Omni.Ast.Expression expression;
        internal Parser.Base.TextRange range;

        internal readonly Parser.Omni.Ast.InPredicate BuildInPredicate(string[] values)
        {
            var textRange = range;
            return new Parser.Omni.Ast.InPredicate(textRange)
            {
                Expression = expression,
                InExpressions = values.Select(v => (Parser.Omni.Ast.Expression)new Parser.Omni.Ast.StringLiteral("'" + v.Replace("'", "''") + "'", textRange)).ToArray(),
            };
        }
    }

    private static IEnumerable<Parser.Omni.Ast.Expression> SplitConjuncts(Parser.Omni.Ast.Expression expression)
    {
        if (expression is Parser.Omni.Ast.BinaryExpression { OperatorType: Parser.Omni.OperatorType.And } and)
        {
            foreach (var left in SplitConjuncts(and.LeftExpression))
            {
                yield return left;
            }

            foreach (var right in SplitConjuncts(and.RightExpression))
            {
                yield return right;
            }

            yield break;
        }

        yield return expression;
    }

    internal Parser.Omni.Ast.OrderByClause? ToOmniOrderByClause(FlaggedListNode? orderBy)
    {
        if (orderBy == null) return null;

        return new Parser.Omni.Ast.OrderByClause(orderBy.TextRange)
        {
            Items = orderBy.Items
                .Select(item => new Parser.Omni.Ast.DescendableExpression(item.TextRange) { Expressions = [ToOmniExpression(item)] })
                .ToArray(),
        };
    }
}
