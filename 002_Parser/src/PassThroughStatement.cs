/*
 * A childless statement node holding only its text range, so a visitor finds nothing beneath it.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class PassThroughStatement : Statement
{
    public PassThroughStatement(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322511655);
}
