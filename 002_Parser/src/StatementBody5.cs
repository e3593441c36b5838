/*
 * Two T-SQL container nodes: a set clause with an optional From child and a list of assignments,
 * and a plain list of statements. Both create their lists on first read with the node as owner.
 * Both visit the non-null entries in list order before the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class SetClauseNode2(TextRange range) : AstNode(range)
{
    [Child] internal OperandPairNode22? From { get => field; set { field = value; value?.SetParentNode(this); } }
    [Child] internal OwnedList<OptionalClause2> Assignments { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }

    public override string NodeName => StringResolver.GetString(-322516223);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (From != null) visitor.Visit(From);
        // From is visited before any assignment, so visitors always see it first, however the
        // clause was written.
        foreach (var assignment in Assignments)
        {
            if (assignment != null) visitor.Visit(assignment);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class StatementListNode(TextRange range) : AstNode(range)
{
    [Child] internal OwnedList<DualListNode> Statements { [MethodImpl(MethodImplOptions.AggressiveInlining)] get => field ??= new(this); }

    public override string NodeName => StringResolver.GetString(-322518490);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (var statement in Statements)
        {
            if (statement != null) visitor.Visit(statement);
        }
        base.AcceptChildren(ref visitor);
    }
}
