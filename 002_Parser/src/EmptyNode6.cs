/*
 * One WITH option of the statement that PairedListNode holds (ExtraAstNodes8.cs Items; filled by
 * ParsePageCheckOption in AlterStatementParser.DbccCommands.cs, which is not written yet).
 */
using Parser.Base;

internal sealed class EmptyNode6 : AstNode
{
    public EmptyNode6(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(EmptyNode6);
}
