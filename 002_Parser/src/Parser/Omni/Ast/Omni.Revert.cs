/*
 * Statement node with no children or fields beyond its base node name.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// <c>REVERT</c>
/// </summary>
public sealed class Revert(TextRange textRange) : Statement(textRange)
{
    public override string NodeName => nameof(Revert);
}
