/*
 * Root node of a parsed Teradata script, which can be turned into the dialect-neutral Omni tree by
 * copying the syntax errors and converting each statement in order.
 */
using Parser.Base;
using Parser.Omni.Ast;

namespace Parser.Teradata.Ast;

public sealed class CompilationUnit : BaseCompilationUnit
{
    internal CompilationUnit(TextRange textRange) : base(textRange)
    {
    }

    public Omni.Ast.CompilationUnit AsOmniCompilationUnit()
    {
        return AsOmniCompilationUnit(null);
    }

    public Omni.Ast.CompilationUnit AsOmniCompilationUnit(string? source)
    {
        var omni = new Omni.Ast.CompilationUnit(TextRange);
        omni.AddSyntaxErrors(SyntaxErrors);
        // Each statement must be a Teradata Statement or the cast throws. With a null source, a
        // statement that has no conversion throws instead of falling back to a native statement.
        omni.AddStatements(Statements.Cast<Statement>().Select(a => a.AsOmniStatement(source)!));

        return omni;
    }

    public override string NodeName => "CompilationUnit";
}
