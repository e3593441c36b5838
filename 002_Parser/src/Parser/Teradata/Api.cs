/*
 * Entry points for parsing a Teradata SQL script into a syntax tree and for printing that tree
 * back out as SQL text.
 */
using Parser.Base;

namespace Parser.Teradata;

public static class Api
{
    /// <summary>
    /// Parse an SQL script into an abstract syntax tree.
    /// </summary>
    /// <param name="sql">The SQL script to parse.</param>
    /// <returns>Abstract syntax tree of the SQL script.</returns>
    public static BaseCompilationUnit ParseScript(string sql)
    {
        return ParseScript(sql, out _);
    }

    /// <summary>
    /// Parse an SQL script into an abstract syntax tree then print the AST as SQL script.
    /// </summary>
    /// <param name="sql">The SQL script to parse.</param>
    /// <returns>New SQL script from AST.</returns>
    public static string ReEmit(string sql)
    {
        var ast = ParseScript(sql);
        // Only the parsed statements are printed, so the output is regenerated from the tree
        // rather than copied from the input.
        return new StringOutput().Script(ast.Statements.Cast<Base.AstNode>());
    }

    /// <summary>
    /// Parse an SQL script into an abstract syntax tree.
    /// </summary>
    /// <param name="sql">The SQL script to parse.</param>
    /// <param name="lex">Lexer used to parse SQL.</param>
    /// <returns>Abstract syntax tree of the SQL script.</returns>
    public static BaseCompilationUnit ParseScript(string sql, out BaseLexer lex)
    {
        // The lexer is handed back to the caller, who can inspect it after parsing has consumed
        // it.
        lex = new TeradataLexer(sql, false);
        return new TeradataSemanticParser(lex).Parse();
    }
}
