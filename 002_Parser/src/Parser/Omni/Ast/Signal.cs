/*
 * Statement node for SIGNAL with a condition name, a SQLSTATE string and an optional list of
 * information items.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class Signal(TextRange textRange) : Statement(textRange)
{
    [Child] public Identifier Condition { get; init { field = value; SetParent(value); } }

    [Child] public StringLiteral SqlState { get; init { field = value; SetParent(value); } }

    [Child] public SignalInformationItem[]? InformationItems { get; init { field = value; SetParents(value); } }

    public override string NodeName => nameof(Signal);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition != null)
            visitor.Visit(Condition);

        if (SqlState != null)
            visitor.Visit(SqlState);

        if (InformationItems != null)
            foreach (var child in InformationItems)
                if (child != null)
                    visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }

}
