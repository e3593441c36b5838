/*
 * Statement node for setting transaction properties, with a kind, an optional snapshot id string
 * and an optional list of transaction modes.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class SetTransaction(TextRange textRange) : Statement(textRange)
{
    [Child] public StringLiteral? SnapshotId { get; init { field = value; SetParent(value); } }

    public SetTransactionType Type { get; init; }

    [Child] public TransactionMode[]? Modes { get; init { field = value; SetParents(value); } }

    public override string NodeName => nameof(SetTransaction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (SnapshotId != null)
            visitor.Visit(SnapshotId);

        if (Modes != null)
            foreach (var child in Modes)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
