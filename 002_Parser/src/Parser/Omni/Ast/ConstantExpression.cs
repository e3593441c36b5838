/*
 * Base for constant expressions; it keeps the literal's text, fixed by the constructor, and has no
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public abstract class ConstantExpression : Expression {
    private readonly string akjp;

    protected ConstantExpression(string valueText, TextRange textRange) : base(textRange) {
        akjp = valueText;
    }

    public string ValueText => akjp;
}
