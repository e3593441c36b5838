/*
 * Statement node with no children or data beyond its text range.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Explain : Statement
{
    public Explain(TextRange textRange) : base(textRange)
    {
    }

    public override string NodeName => nameof(Explain);
}
