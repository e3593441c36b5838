/*
 * Converts a top-level SQL Server compilation unit to and from the Omni form with
 * SqlToOmniConverter. Statements and syntax errors are carried across in both directions.
 */
using Parser.Omni.Ast;
using Parser.Omni.Interfaces.Ast;
using Parser.TSQL.Base.Ast;
using System.Linq;

namespace Parser.TSQL.SqlServer.Ast;

public class CompilationUnit : TSQLBaseCompilationUnit, ITranslatableCompilationUnit
{
    internal CompilationUnit(Parser.Base.TextRange textRange) : base(textRange) {

    }

    #region OmniAst

    public override Parser.Omni.Ast.CompilationUnit AsOmniCompilationUnit()
    {
        var result = new Omni.Ast.CompilationUnit(TextRange);
        result.AddSyntaxErrors(this.SyntaxErrors);

        var translator = new SqlToOmniConverter();
        // Cast throws InvalidCastException if any statement is not a T-SQL Statement.
        result.AddStatements(this.Statements.Cast<Parser.TSQL.Base.Ast.Statement>().Select(translator.ToOmniStatement));

        return result;
    }

    /// <summary>
    /// This method hides the base FromOmni, and a null input returns null. SelectMany is used
    /// because one Omni statement can expand into several T-SQL statements.
    /// </summary>
    public new CompilationUnit FromOmni(Omni.Ast.CompilationUnit omni)
    {
        if (omni == null)
            return null;

        var result = new CompilationUnit(omni.TextRange);
        var translator = new SqlToOmniConverter();
        result.AddStatements(omni.Statements.Cast<Parser.Omni.Ast.Statement>().SelectMany(translator.ToTsqlStatements));
        result.AddSyntaxErrors(omni.SyntaxErrors);

        return result;
    }

    #endregion
}
