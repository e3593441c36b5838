/*
 * The T-SQL statements that one FromOmni call produced from a list of Omni statements, in order
 * (written from its callers, the dialect Apis' FromOmni).
 */
using System.Collections.Generic;

public sealed class TranslationResult
{
    private TranslationResult(IReadOnlyList<Parser.TSQL.Base.Ast.Statement> statements)
    {
        Statements = statements;
    }

    public IReadOnlyList<Parser.TSQL.Base.Ast.Statement> Statements { get; }

    public static TranslationResult Build(IEnumerable<Parser.TSQL.Base.Ast.Statement> statements)
    {
        return new TranslationResult(new List<Parser.TSQL.Base.Ast.Statement>(statements));
    }
}
