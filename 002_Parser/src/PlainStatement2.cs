/*
 * A T-SQL statement node with no children or fields of its own beyond its text range.
 */
using Parser.Base;

internal sealed class PlainStatement2 : Parser.TSQL.Base.Ast.Statement
{
    public PlainStatement2(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => StringResolver.GetString(-322532774);
}
