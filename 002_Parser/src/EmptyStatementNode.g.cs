using Parser.Base;

internal sealed class EmptyStatementNode : Parser.TSQL.Base.Ast.Statement
{
    public EmptyStatementNode(TextRange textRange) : base(textRange) { }

    public override string NodeName => "NextValueFor2";
}
