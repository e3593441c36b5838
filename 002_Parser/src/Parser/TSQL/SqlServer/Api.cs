/*
 * Provides entry points for parsing SQL Server scripts and for converting statements between the
 * T-SQL and Omni syntax trees. Parsing has three overloads, and the two that throw are built on
 * the one that returns a ResultTuple. Conversion creates a SqlToOmniConverter for each call and
 * maps statements one by one, in order.
 */
using System;
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Ast;
using Parser.Omni.Interfaces.Ast;
using Parser.TSQL.Base.Ast;
using Parser.TSQL.SqlServer.Ast;
using Util;

namespace Parser.TSQL.SqlServer;

public static class Api {
    public const string ManualRewriteMarker = "-- >>> MANUAL REWRITE REQUIRED";

    /// <summary>
    /// The lexer is discarded, and syntax errors surface as a TranspilationException.
    /// </summary>
    public static BaseCompilationUnit ParseScript(string sql) {
        return ParseScript(sql, out _);
    }

    public static BaseCompilationUnit ParseScript(string sql, out BaseLexer lex) {
        var success = ParseScript(sql, out lex, out var unit);
        if (success.Failed)
            throw new TranspilationException(success.ErrorMessage);
        return unit;
    }

    /// <summary>
    /// Syntax errors never cause a throw here: unit is always assigned, and any errors are reported
    /// through the failure result, whose message is built from the errors and the source text.
    /// </summary>
    public static ResultTuple ParseScript(string sql, out BaseLexer lex, out BaseCompilationUnit unit) {
        lex = new TSqlLexer2(sql, false);
        var parser = new AlterStatementParser(lex);
        unit = parser.Parse();

        if (unit.SyntaxErrors.Count != 0)
            return ResultTuple.Failure(Parser.Base.Helper.DescribeFirstError(unit.SyntaxErrors, sql), "Unexpected token");

        return ResultTuple.Success;
    }

    /// <summary>
    /// Builds the test run context for the given statement.
    /// </summary>
    public static TestRunContext GetTestRunContext(
        Parser.TSQL.Base.Ast.Statement statement,
        Func<Meta.FullyQualifiedName, string>? GetObjectSource = null
        ){
        return TestParameterBuilder2.BuildTestRunContext(statement, GetObjectSource);
    }

    public static IReadOnlyList<Parser.Omni.Ast.Statement> AsOmni(IEnumerable<Parser.TSQL.Base.Ast.Statement> statements) {
        // One converter serves the whole sequence, and each input statement yields exactly one
        // Omni statement in the same order.
        var translator = new SqlToOmniConverter();
        List<Parser.Omni.Ast.Statement> result = [];

        foreach (var statement in statements) {
            var omni = translator.ToOmniStatement(statement);
            result.Add(omni);
        }

        return result;
    }
    
    /// <summary>
    /// Translates a single T-SQL expression to an Omni expression.
    /// </summary>
    internal static Parser.Omni.Ast.Expression TranslateExpression(SqlExpression a){
        var translator = new SqlToOmniConverter();
        return translator.ToOmniExpression(a);
    }

    /// <summary>
    /// One Omni statement may yield several T-SQL statements, which are flattened in order.
    /// SourceText is handed to the converter when it is supplied.
    /// </summary>
    public static TranslationResult FromOmni(IEnumerable<Parser.Omni.Ast.Statement> omniStatements, string? sourceText = null) {
        var translator = new SqlToOmniConverter { SourceText = sourceText };
        List<Parser.TSQL.Base.Ast.Statement> statements = [];

        foreach (var omni in omniStatements) {
            var statement = translator.ToTsqlStatements(omni);
            statements.AddRange(statement);
        }

        return TranslationResult.Build(statements);
    }
}
