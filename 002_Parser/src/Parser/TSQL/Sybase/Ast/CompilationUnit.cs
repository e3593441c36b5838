/*
 * Converts a parsed dialect script to and from the vendor-neutral tree, carrying syntax errors
 * across both ways. Going out, each statement becomes exactly one neutral statement; coming back,
 * one neutral statement may yield several.
 */
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Omni.Interfaces.Ast;

namespace Parser.TSQL.Sybase.Ast
{
    public class CompilationUnit : TSQLBaseCompilationUnit, ITranslatableCompilationUnit
    {
        internal CompilationUnit(TextRange textRange) : base(textRange)
        {
        }

        public override Omni.Ast.CompilationUnit AsOmniCompilationUnit()
        {
            var omni = new Omni.Ast.CompilationUnit(TextRange);
            omni.AddSyntaxErrors(SyntaxErrors);
            var translator = new TsqlToOmniTranslator();
            // Cast throws if any held statement is not a dialect Statement, and the order of the
            // statements is kept.
            omni.AddStatements(Statements.Cast<Statement>().Select(statement => translator.TranslateStatementNode(statement)));

            return omni;
        }

        public CompilationUnit FromOmni(Omni.Ast.CompilationUnit omni)
        {
            // Null input gives null output instead of an empty unit.
            if (omni == null) return null;
            var compilationUnit = new CompilationUnit(omni.TextRange);
            var translator = new TsqlToOmniTranslator();
            compilationUnit.AddStatements(omni.Statements.Cast<Omni.Ast.Statement>()
                .SelectMany(statement => translator.TranslateOmniStatement(statement)));
            compilationUnit.AddSyntaxErrors(omni.SyntaxErrors);
            return compilationUnit;
        }
    }
}
