/*
 * A parameterless built-in function call; it adds only a node name, and its constructor lets every
 * required base member be omitted.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Представляет специальную функции без параметров.
/// </summary>
public sealed class BuiltInFunctionWithoutParameters : BaseFunctionExpression
{
    [SetsRequiredMembers]
    public BuiltInFunctionWithoutParameters(TextRange textRange)
        :base(textRange)
    {
    }

    public override string NodeName => "встроенная_функция_без_параметров";
}
