/*
 * One column item of a Teradata ALTER statement (AlterTableStatement.Columns).
 */
using Parser.Base;

namespace Parser.TSQL.Base;

internal sealed class AlterCompileNode : AstNode
{
    public AlterCompileNode(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(AlterCompileNode);
}
