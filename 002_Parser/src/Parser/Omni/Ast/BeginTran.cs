/*
 * Represents a statement that begins a transaction, with an optional transaction name, a WithMark
 * flag and an optional mark text. The name and the mark are init-only children parented to this
 * node and visited in that order. WithMark is plain data and is not visited, and nothing here ties
 * it to whether MarkExpression is present.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BeginTran : Statement
{
    private readonly bool _withMark;

    public BeginTran(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public Identifier? Transaction
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public bool WithMark
    {
        get => _withMark;
        init => _withMark = value;
    }

    [Child] public StringLiteral? MarkExpression
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(BeginTran);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Transaction != null)
        {
            visitor.Visit(Transaction);
        }

        if (MarkExpression != null)
        {
            visitor.Visit(MarkExpression);
        }

        base.AcceptChildren(ref visitor);
    }
}
