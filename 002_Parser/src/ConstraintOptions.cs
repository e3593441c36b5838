/*
 * Node that owns a list of constraint alteration items and visits every non-null item in list
 * order before calling the base visit.
 */
#pragma warning disable nullable

internal sealed class ConstraintOptions : global::Parser.Base.AstNode
{
    private global::Parser.Base.OwnedList<global::ConstraintAlterationItem> _clauses;

    public ConstraintOptions(global::Parser.Base.TextRange textRange) : base(textRange) { }

    [global::Parser.Base.Child]
    internal global::Parser.Base.OwnedList<global::ConstraintAlterationItem> Clauses
    {
        // Lazy creation with this node as owner means callers add items through Clauses and never
        // need to check it for null.
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get => _clauses ??= new global::Parser.Base.OwnedList<global::ConstraintAlterationItem>(this);
    }

    public override string NodeName => global::StringResolver.GetString(-322511243);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Clauses != null)
            foreach (var item in Clauses)
                if (item != null)
                    visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
