/*
 * An atomic block (BEGIN ATOMIC ... END) of a natively compiled routine: the SET option statements
 * that open it in Blocks, then its statements in Statements.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class StatementAndBlockNode(TextRange range) : Statement(range)
{
    private OwnedList<SetOptionsStatement> blocks;
    private OwnedList<Statement> statements;

    [Child]
    internal OwnedList<SetOptionsStatement> Blocks
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => blocks ?? (blocks = new OwnedList<SetOptionsStatement>(this));
    }

    [Child]
    internal OwnedList<Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => statements ?? (statements = new OwnedList<Statement>(this));
    }

    public override string NodeName => nameof(StatementAndBlockNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (SetOptionsStatement node in Blocks)
        {
            if (node != null)
                visitor.Visit(node);
        }
        foreach (Statement node in Statements)
        {
            if (node != null)
                visitor.Visit(node);
        }
        base.AcceptChildren(ref visitor);
    }
}
