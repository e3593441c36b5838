/*
 * A statement node with no parts beyond its text range.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NullStatement : Statement
{
    public NullStatement(TextRange textRange) : base(textRange) { }

    public override string NodeName => nameof(NullStatement);
}
