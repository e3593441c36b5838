/*
 * An expression node with no neutral form: AsOmniExpression always throws NotSupportedException,
 * so a tree conversion that reaches it fails.
 */
using System;
using Parser.Base;

internal sealed class UnsupportedExpression : Parser.Teradata.Ast.Expression
{
	public UnsupportedExpression(TextRange range) : base(range)
	{
	}

	public override Parser.Omni.Ast.Expression AsOmniExpression() => throw new NotSupportedException();

	public override string NodeName => StringResolver.GetString(-322516891);
}
