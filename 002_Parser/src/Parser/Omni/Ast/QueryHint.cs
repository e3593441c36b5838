/*
 * A query hint: its type and, for hints that take one, a value.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class QueryHint(TextRange textRange) : AstNode(textRange)
{
    public QueryHintType HintType { get; set; }

    [Child] public Expression? Value { get; set { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(QueryHint);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value is not null)
            visitor.Visit(Value);

        base.AcceptChildren(ref visitor);
    }
}
