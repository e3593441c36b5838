/*
 * The top-level loop of the Teradata parser, built like the Db2 parser's MatchCompilationUnit: it
 * always returns a unit. Semicolons between statements are skipped; a token that can't start a
 * statement, or a statement that fails to parse, is gathered into one pending error range, which
 * FlushErrors hands to the unit before the next good statement and at the end.
 */
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed partial class TeradataSemanticParser : BaseSemantic
{
    public override bool MatchCompilationUnit(out BaseCompilationUnit unit)
    {
        var a = new Parser.Teradata.Ast.CompilationUnit(LookAheadToken.TextRange);
        CompilationUnit = unit = a;
        int errorStart = -1;
        int errorEnd = -1;
        while (!IsAtEnd)
        {
            if (PeekTokenKind() == TokenId.Semicolon)
            {
                Advance();
                continue;
            }

            var start = Offset;
            // A script's statements are SQL statements (ParseStatement2); the routine statements
            // of ParseStatement stand inside a procedure's BEGIN ... END.
            if (ParseStatement2(out Parser.Teradata.Ast.Statement statement))
            {
                FlushErrors(a, ref errorStart, ref errorEnd);
                if (statement != null)
                    a.AddStatement(statement);
            }
            else
            {
                // What the failed statement consumed joins the error range, and one more token is
                // skipped, so the loop always moves forward.
                if (statement != null)
                    errorEnd = Math.Max(errorEnd, statement.TextRange.EndOffset);
                if (errorStart == -1 && Offset > start)
                    errorStart = Lex[start + 1].StartOffset;
                SkipUnrecognizedToken(ref errorStart, ref errorEnd);
            }
        }

        FlushErrors(a, ref errorStart, ref errorEnd);
        if (Token.Id != Token.NullValue.Id)
            a.EndOffset = Token.EndOffset;
        return true;
    }
}
