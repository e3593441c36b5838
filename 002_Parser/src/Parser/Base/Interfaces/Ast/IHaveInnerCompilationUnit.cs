/*
 * A statement that carries a compilation unit of its own (a script parsed inside it), whose
 * syntax errors count for the unit that holds the statement.
 */
namespace Parser.Base.Interfaces.Ast;

public interface IHaveInnerCompilationUnit
{
    BaseCompilationUnit InnerCompilationUnit { get; }
}
