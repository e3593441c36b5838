/*
 * One query option of an OPTION clause: its type, a query hint, or a label.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class QueryOption(TextRange textRange) : AstNode(textRange)
{
    public QueryOptionType Type { get; init; }

    [Child] public QueryHint? Hint { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public StringLiteral? LabelName { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(QueryOption);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Hint is not null)
            visitor.Visit(Hint);
        if (LabelName is not null)
            visitor.Visit(LabelName);

        base.AcceptChildren(ref visitor);
    }
}
