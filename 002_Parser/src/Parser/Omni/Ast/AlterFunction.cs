/*
 * Node for an ALTER FUNCTION statement that adds nothing beyond its node name.
 */
using Parser.Base;

namespace Parser.Omni.Ast;


public sealed partial class AlterFunction(TextRange textRange): Statement(textRange)
{
	public override string NodeName => "ALTER FUNCTION";
}
