using Parser.Base;

namespace Parser.Omni.Ast;

public class NullExpression : Expression
{
    public NullExpression(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// Always evaluates to null, because this node holds no value to return.
    /// </summary>
    public override object Evaluate() => null;

    public override string NodeName => nameof(NullExpression);
}
