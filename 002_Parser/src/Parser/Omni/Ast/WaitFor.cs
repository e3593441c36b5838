/*
 * Statement node holding an optional Delay expression plus a WaitForType. Only the delay is a
 * child, and it is visited before the base statement's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class WaitFor(TextRange textRange) : Statement(textRange)
{
    [Child] public Expression Delay { get=>field; init{field = value; value?.SetParentNode(this);} }
    public WaitForType Type { get; init; }
    public override string NodeName { get; } = nameof(WaitFor).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Delay is not null)
            visitor.Visit(Delay);

        base.AcceptChildren(ref visitor);
    }
}
