/*
 * A RAISE statement that signals an error, with its message.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Raise(TextRange textRange) : Statement(textRange)
{
    [Child] public Expression? Message { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(Raise);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Message is not null)
            visitor.Visit(Message);

        base.AcceptChildren(ref visitor);
    }
}
