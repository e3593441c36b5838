/*
 * A statement node with no children or fields beyond its text range and its node name.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class EmptyStatement : Statement
{
    internal EmptyStatement(TextRange textRange) : base(textRange) { }

    public override string NodeName => StringResolver.GetString(-322516082);
}
