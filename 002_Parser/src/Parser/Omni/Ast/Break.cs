/*
 * A BREAK statement node with no children; it adds only its node name to the base statement.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Класс узла оператора BREAK.
/// </summary>
public sealed class Break : Statement
{
    [SetsRequiredMembers]
    public Break(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "прервать";
}
