/*
 * Compilation unit for this dialect, converting whole parsed scripts to and from the shared syntax
 * tree. Statements and syntax errors are copied across both ways. Each statement of this dialect
 * maps to exactly one shared statement, while a shared statement may expand into several.
 */
using System.Linq;
using Parser.Base;
using Parser.Omni.Ast;

namespace Parser.TSQL.FabricWarehouse.Ast;

public class CompilationUnit : Base.Ast.TSQLBaseCompilationUnit
{
    internal CompilationUnit(TextRange textRange) : base(textRange)
    {
    }

    public override Parser.Omni.Ast.CompilationUnit AsOmniCompilationUnit()
    {
        Parser.Omni.Ast.CompilationUnit cu = new(TextRange);
        cu.AddSyntaxErrors(SyntaxErrors);
        AstConverter converter = new();
        // Each statement maps one-to-one through ConvertStatement2, and a single converter is
        // reused for the whole unit.
        cu.AddStatements(Statements.Cast<Base.Ast.Statement>().Select(a => converter.ConvertStatement2(a)));
        return cu;
    }

    public CompilationUnit? FromOmni(Parser.Omni.Ast.CompilationUnit? omni)
    {
        if (omni is null)
        {
            return null;
        }

        CompilationUnit cu = new CompilationUnit(omni.TextRange);
        AstConverter converter = new();
        // SelectMany flattens the result, because ConvertStatement may yield zero or more
        // statements for each shared one.
        cu.AddStatements(omni.Statements.Cast<Parser.Omni.Ast.Statement>().SelectMany(a => converter.ConvertStatement(a)));
        cu.AddSyntaxErrors(omni.SyntaxErrors);
        return cu;
    }
}
