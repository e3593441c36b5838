/*
 * T-SQL statement node with no children or fields, carrying only its text range and a resolved
 * node name.
 */
using Parser.Base;

#pragma warning disable CS1591

internal sealed class EmptyStatement4 : Parser.TSQL.Base.Ast.Statement
{
    internal EmptyStatement4(TextRange range)
        : base(range)
    {
    }

    public override string NodeName => StringResolver.GetString(-322518189);
}
#pragma warning restore CS1591
