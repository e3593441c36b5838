/*
 * A DB2 statement with no children or data that converts into the shared form as a null statement
 * covering the same text range.
 */
using Parser.Base;

internal sealed class EmptyStatement5 : Parser.Db2.Ast.Statement
{
    public EmptyStatement5(TextRange textRange) : base(textRange)
    {
    }

    internal Parser.Omni.Ast.NullStatement ToOmniNullStatement()
    {
        return new Parser.Omni.Ast.NullStatement(TextRange);
    }

    public override string NodeName => StringResolver.GetString(-322516082);
}
