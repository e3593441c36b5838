/*
 * A childless statement node that carries only its text range and its node name.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class NoOpStatement : Statement
{
    public NoOpStatement(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322562073);
}
