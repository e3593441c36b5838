/*
 * The WITH option list of a procedure or function (CreateProcedureStatement.Options,
 * CompoundStatement8.Body): procedure options in source order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class OptionListNode2(TextRange range) : AstNode(range)
{
    private OwnedList<ProcedureOptionNode> items;

    [Child]
    internal OwnedList<ProcedureOptionNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ?? (items = new OwnedList<ProcedureOptionNode>(this));
    }

    public override string NodeName => nameof(OptionListNode2);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        foreach (ProcedureOptionNode node in Items)
        {
            if (node != null)
                visitor.Visit(node);
        }
        base.AcceptChildren(ref visitor);
    }
}
