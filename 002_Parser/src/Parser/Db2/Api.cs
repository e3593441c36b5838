/*
 * Entry points that parse a script into a compilation unit. The overloads chain from simplest to
 * fullest, and only the fullest one does the parsing.
 */
using Parser.Base;

namespace Parser.Db2;

public static class Api
{
    public static BaseCompilationUnit ParseScript
    (
        string sql
    )
        => ParseScript(sql, out _);

    public static BaseCompilationUnit ParseScript
    (
        string sql
        , out BaseLexer lex
    )
    {
        // Turns the first syntax error into a TranspilationException instead of returning a
        // partial unit.
        var xs = ParseScript(sql, out lex, out var u);
        return xs.Failed
            ? throw new TranspilationException(xs.ErrorMessage)
            : u;
    }

    public static Util.ResultTuple ParseScript
    (
        string sql
        , out BaseLexer lex
        , out BaseCompilationUnit unit
    )
    {
        unit = new Db2SemanticParser(lex = new Db2Lexer(sql, false)).Parse();

        return unit.SyntaxErrors.Count == 0
            ? Util.ResultTuple.Success
            : Util.ResultTuple.Failure(Parser.Base.Helper.DescribeFirstError(unit.SyntaxErrors, sql), $"Syntax error:");
    }
}
