/*
 * A REPEAT loop of a Teradata stored-procedure body: the begin label (TrueBranch), the body
 * statements (Branches), the UNTIL condition and the end label (FalseBranch), read by the binder
 * in that order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

/// <summary>
/// Stores the parts of a REPEAT loop as children parented to this node, and visits them in source
/// order: begin label, body statements, UNTIL condition, end label. The labels and the condition
/// are nullable, and traversal skips whichever are unset.
/// </summary>
internal sealed class ConditionalStatement : Parser.Teradata.Ast.Statement
{
    private IdentifierNode? _trueBranch;
    private IdentifierNode? _falseBranch;
    private Parser.Teradata.Ast.Expression? _condition;
    private OwnedList<Parser.Teradata.Ast.Statement>? _branches;

    public ConditionalStatement(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierNode? TrueBranch
    {
        get => _trueBranch;
        set { _trueBranch = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<Parser.Teradata.Ast.Statement> Branches
    {
        // Reading this allocates an empty owned list on first access, while AcceptChildren checks
        // the backing field instead, so traversing a loop whose body was never read allocates
        // nothing.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _branches ??= new OwnedList<Parser.Teradata.Ast.Statement>(this);
    }

    [Child]
    internal Parser.Teradata.Ast.Expression? Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal IdentifierNode? FalseBranch
    {
        get => _falseBranch;
        set { _falseBranch = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(ConditionalStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TrueBranch is not null)
            visitor.Visit(TrueBranch);
        // Null entries in the body list are skipped rather than passed to the visitor.
        if (_branches is not null)
        {
            foreach (var branch in _branches)
            {
                if (branch is not null)
                    visitor.Visit(branch);
            }
        }
        // The condition is visited after the body, matching UNTIL's place after the statements, so
        // a visitor that tracks order sees every body statement before the loop's test.
        if (Condition is not null)
            visitor.Visit(Condition);
        if (FalseBranch is not null)
            visitor.Visit(FalseBranch);
        base.AcceptChildren(ref visitor);
    }
}
