/*
 * Statement node without children. Its only state is the WithOverride flag, set in an initializer.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// <c>RECONFIGURE [WITH OVERRIDE]</c>
/// </summary>
public sealed class Reconfigure(TextRange textRange) : Statement(textRange)
{
    public bool WithOverride { get; init; }

    public override string NodeName => nameof(Reconfigure);
}
