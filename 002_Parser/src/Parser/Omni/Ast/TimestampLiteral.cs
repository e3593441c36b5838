/*
 * Expression node that wraps a StringLiteral holding the timestamp text. AcceptChildren visits
 * that literal, if present, before the base class.
 */
using Parser.Base;
using Parser.Base.Binding;
namespace Parser.Omni.Ast;


/// <summary>
/// Because it derives from Expression, it can fill any Expression slot, such as
/// TemporalClause.AsOf.
/// </summary>
public sealed class TimestampLiteral : Expression
{
    private StringLiteral? literal;

    public TimestampLiteral(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public StringLiteral? Literal { get => literal;
        init
        {
            this.literal = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => "TimestampLiteral";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Literal != null)
        {
            visitor.Visit(this.Literal);
        }
        base.AcceptChildren(ref visitor);
    }
}
