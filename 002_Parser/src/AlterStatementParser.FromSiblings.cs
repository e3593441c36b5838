/*
 * Members of the SQL Server parser that its own files call but hold no body for, taken from the
 * sibling T-SQL parser classes (AlterStatementParser2, AlterStatementParser3, TSqlClauseParser)
 * and adapted to this class (node types renamed to the ones this class's callers use).
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

internal sealed partial class AlterStatementParser
{
    /// <summary>
    /// Adapts the concrete Statement from ParseStatement to the IStatement interface; the out value
    /// is whatever ParseStatement produced, assigned even when the result is false.
    /// </summary>
    public override bool MatchStatement(out IStatement statement)
    {
        bool result = ParseStatement(out Statement parsedStatement);

        statement = parsedStatement;

        return result;
    }

    /// <summary>
    /// Same adaptation for expressions: ParseOrExpression's SqlExpression is handed back as
    /// IExpression, whether or not parsing succeeded.
    /// </summary>
    public override bool MatchExpression(out IExpression expression)
    {
        bool result = ParseOrExpression(out SqlExpression parsedExpression);

        expression = parsedExpression;

        return result;
    }
}
