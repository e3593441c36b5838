/*
 * Base for this dialect's compilation units. Subclasses are limited to this assembly and must
 * supply conversion to the Omni compilation unit.
 */
using Parser.Base;
using Parser.Omni.Ast;
using Parser.TSQL.Base.Ast;
namespace Parser.TSQL.Base.Ast;

public abstract class TSQLBaseCompilationUnit : Parser.Base.BaseCompilationUnit
{
	private protected TSQLBaseCompilationUnit(Parser.Base.TextRange textRange)
		: base(textRange)
	{
	}

	public abstract Parser.Omni.Ast.CompilationUnit AsOmniCompilationUnit();
}
