/*
 * A clause node with no parts of its own; it holds only its text range.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NewValuesClause : AstNode
{
    public NewValuesClause(TextRange textRange) : base(textRange) { }

    public override string NodeName => nameof(NewValuesClause);
}
