/*
 * A constant boolean literal whose Value is stored apart from the source text; the constructor
 * does not parse valueText, so Value stays false until set.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Представляет константное выражение - логическое значение.
/// </summary>
public sealed class BooleanLiteral : ConstantExpression
{
    private bool _value;

    [SetsRequiredMembers]
    public BooleanLiteral(string valueText, TextRange textRange)
        : base(valueText, textRange)
    {
    }

    public bool Value
    {
        get => _value;
        set => _value = value;
    }

    public override string NodeName => "булевый_литерал";
}
