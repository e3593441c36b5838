/*
 * Wraps the day count of an AFTER clause as an IntegerLiteral child. The count is linked back to
 * this node on init and, when present, is visited before the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Integer value followed by the DAY keyword.
/// </summary>
public sealed class IlmTimePeriod : AstNode
{
    public IlmTimePeriod(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public IntegerLiteral? Value
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IlmTimePeriod);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value is not null) visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
