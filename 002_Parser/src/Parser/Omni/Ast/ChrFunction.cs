/*
 * Models a single-argument character function call; its one expression child is linked back to
 * this node when set and is visited before the base walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ChrFunction(TextRange textRange) : BaseFunctionExpression(textRange)
{
    [Child]
    public Expression Expression { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "Chr";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Expression is not null)
            visitor.Visit(Expression);

        base.AcceptChildren(ref visitor);
    }
}
