/*
 * A CASE expression node with an optional operand, an optional else result and a list of WHEN
 * clauses stored as ExpressionPairStatement children. Operand and else result are typed as
 * QuotedStringLiteral and reparented on assignment. The clause list is created and owned on first
 * read.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class CaseExpression(TextRange range) : AstNode(range)
{
    private OwnedList<ExpressionPairStatement>? _whenClauses;
    private QuotedStringLiteral? _operand;
    private QuotedStringLiteral? _elseResult;

    [Parser.Base.Child]
    internal QuotedStringLiteral? Operand
    {
        get { return _operand; }
        set
        {
            _operand = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal QuotedStringLiteral? ElseResult
    {
        get { return _elseResult; }
        set
        {
            _elseResult = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<ExpressionPairStatement> WhenClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _whenClauses ??= new OwnedList<ExpressionPairStatement>(this); }
    }

    public override string NodeName => StringResolver.GetString(-322550454);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Operand != null)
            visitor.Visit(Operand);

        // The else result is visited before the WHEN clauses, so a visitor walking this node meets
        // it ahead of every clause.
        if (ElseResult != null)
            visitor.Visit(ElseResult);

        if (WhenClauses != null)
        {
            foreach (var child in WhenClauses)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
