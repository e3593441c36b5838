/*
 * ALTER PROCEDURE node that reuses BaseProcedure and adds only its node name.
 */
using Parser.Base;


namespace Parser.Omni.Ast;

public partial class AlterProcedure(TextRange textRange): BaseProcedure(textRange)
{
	public override string NodeName => "ALTER PROCEDURE";
}
