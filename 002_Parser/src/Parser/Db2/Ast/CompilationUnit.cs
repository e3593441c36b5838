/*
 * Wraps a parsed script and converts it into the dialect-neutral compilation unit. It copies the
 * syntax errors, converts each statement, and drops the statements that convert to null.
 */
using Parser.Omni.Interfaces.Ast;

namespace Parser.Db2.Ast;

public sealed class CompilationUnit : BaseCompilationUnit, ITranslatableCompilationUnit
{
    internal CompilationUnit(TextRange textRange)
        : base(textRange)
    { }

    public Omni.Ast.CompilationUnit AsOmniCompilationUnit()
    {
        var ret = new Omni.Ast.CompilationUnit(TextRange);
        ret.AddSyntaxErrors(SyntaxErrors);
        ret.AddStatements(Statements
            .Cast<Statement>()
            .Select(a => a.AsOmniStatement())
            .Where(a => a != null));
        return ret;
    }

    public override string NodeName => "COMPILATION UNIT";
}
