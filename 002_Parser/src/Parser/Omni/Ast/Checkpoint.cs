/*
 * Represents a checkpoint statement whose only child is an optional duration expression. When the
 * duration is absent, the visitor goes straight to the base walk.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class Checkpoint(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Expression Duration { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "Checkpoint";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Duration is not null)
            visitor.Visit(Duration);

        base.AcceptChildren(ref visitor);
    }
}
