/*
 * Marks a DB2 statement position that holds no content, with no children or state of its own.
 */
using Parser.Base;

internal sealed class EmptyStatement2 : Parser.Db2.Ast.Statement
{
    public EmptyStatement2(TextRange location) : base(location) {}

    public override string NodeName => StringResolver.GetString(-322518143);
}
