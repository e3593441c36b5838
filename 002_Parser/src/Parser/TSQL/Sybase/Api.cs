/*
 * Entry points for parsing Sybase T-SQL and for moving statements to and from the Omni form. A
 * core overload lexes, parses and turns syntax errors into a failed ResultTuple, and the throwing
 * overloads wrap it. AsOmni and FromOmni each reuse one translator for every statement, in input
 * order.
 */
using Parser.Base;
using Util;

namespace Parser.TSQL.Sybase;

public static class Api
{
    public const string ManualRewriteMarker = "-- >>> MANUAL REWRITE REQUIRED";

    public static BaseCompilationUnit ParseScript(string sql)
    {
        return ParseScript(sql, out _);
    }

    public static BaseCompilationUnit ParseScript(string sql, out BaseLexer lex)
    {
        // The unit is assigned even when parsing fails, but this overload discards it and throws
        // with the error description.
        var result = ParseScript(sql, out lex, out var unit);
        if (result.Failed)
            throw new TranspilationException(result.ErrorMessage);
        return unit;
    }

    public static ResultTuple ParseScript(string sql, out BaseLexer lex, out BaseCompilationUnit unit)
    {
        lex = new TSqlLexer(sql, false);
        unit = new AlterStatementParser3(lex).Parse();
        // Any syntax error counts as failure, but only the first one is described, using the
        // original sql text.
        if (unit.SyntaxErrors.Count > 0)
            return ResultTuple.Failure(Parser.Base.Helper.DescribeFirstError(unit.SyntaxErrors, sql), StringResolver.GetString(-322511616));

        return ResultTuple.Success;
    }

    public static TestRunContext GetTestRunContext(TSQL.Base.Ast.Statement statement, Func<Meta.FullyQualifiedName, string>? GetObjectSource = null)
        => ReferenceResolver.BuildTestRunContext(statement, GetObjectSource);

    public static IReadOnlyList<Omni.Ast.Statement> AsOmni(IEnumerable<TSQL.Base.Ast.Statement> statements)
    {
        var t2o = new TsqlToOmniTranslator();
        var result = new List<Omni.Ast.Statement>();
        foreach (var stmt in statements)
        {
            var mapped = t2o.TranslateStatementNode(stmt);
            result.Add(mapped);
        }
        return result;
    }

    public static TranslationResult FromOmni(IEnumerable<Omni.Ast.Statement> omniStatements, string? sourceText = null)
    {
        var o2t = new TsqlToOmniTranslator { SourceText = sourceText };
        var output = new List<TSQL.Base.Ast.Statement>();
        foreach (var omni in omniStatements)
        {
            // One Omni statement may expand into several T-SQL statements; AddRange flattens them
            // in order before Build.
            var statements = o2t.TranslateOmniStatement(omni);
            output.AddRange(statements);
        }
        return TranslationResult.Build(output);
    }
}
