/*
 * Holds an ordered list of ConstraintAlterationItem values, created on first access with this node
 * as its owner. AcceptChildren visits each non-null entry in list order and then the base class's
 * children. Reading Values there creates the list if it does not exist yet.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class ValueListNode3 : AstNode
{
    private OwnedList<ConstraintAlterationItem>? _values;

    public ValueListNode3(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<ConstraintAlterationItem> Values
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _values ??= new OwnedList<ConstraintAlterationItem>(this);
    }

    public override string NodeName => StringResolver.GetString(-322511313);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Values != null)
            foreach (var child in Values)
            {
                if (child != null) visitor.Visit(child);
            }

        base.AcceptChildren(ref visitor);
    }
}
