/*
 * Converts the Synapse compilation unit to and from the Omni form with AstConverter, copying
 * syntax errors and converting statements in order.
 */
using System.Linq;
using Parser.Base;
using Parser.TSQL.Base.Ast;

namespace Parser.TSQL.Synapse.Ast;

public class CompilationUnit : TSQLBaseCompilationUnit
{
  internal CompilationUnit(TextRange textRange) : base(textRange)
  {
  }

  public override Parser.Omni.Ast.CompilationUnit AsOmniCompilationUnit()
  {
    var cu = new Parser.Omni.Ast.CompilationUnit(TextRange);
    cu.AddSyntaxErrors(SyntaxErrors);
    var parser = new AstConverter();
    // Each statement converts to exactly one Omni statement, and Cast throws InvalidCastException
    // if an item is not a Statement.
    cu.AddStatements(Statements.Cast<Statement>().Select(parser.ConvertStatement2));
    return cu;
  }

  public CompilationUnit? FromOmni(Parser.Omni.Ast.CompilationUnit? omni)
  {
    if (omni == null) return null;

    var cu = new CompilationUnit(omni.TextRange);
    var parser = new AstConverter();
    // One Omni statement may expand to several Synapse statements through SelectMany. This method
    // reads no instance state.
    cu.AddStatements(omni.Statements.Cast<Parser.Omni.Ast.Statement>().SelectMany(parser.ConvertStatement));
    cu.AddSyntaxErrors(omni.SyntaxErrors);
    return cu;
  }
}
