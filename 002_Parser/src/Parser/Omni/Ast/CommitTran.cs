/*
 * Represents a commit statement with an optional transaction name. NodeName reports it as
 * CommitOperation, and only a present name is visited before the base walk.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class CommitTran(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? Transaction { get; init {field = value; value?.SetParentNode(this); } }

    public override string NodeName => "CommitOperation";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Transaction is not null)
            visitor.Visit(Transaction);

        base.AcceptChildren(ref visitor);
    }
}
