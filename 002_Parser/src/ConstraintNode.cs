/*
 * Holds a constraint reference as a qualified name, an owned list of OperandPairNode4 items, an
 * enabled flag and a ConstraintItemKind. The name and then each non-null item are visited before
 * the base children. The flag and kind are plain fields, reached only through their get and set
 * methods.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class ConstraintNode : AstNode
{
    private bool isEnabled;

    [Child]
    internal QualifiedNameExpression Constraint
    {
        get => constraint;
        set
        {
            constraint = value;
            value?.SetParentNode(this);
        }
    }
    
    private QualifiedNameExpression constraint;

    [Child]
    internal OwnedList<OperandPairNode4> Items => items ??= new OwnedList<OperandPairNode4>(this);
    private OwnedList<OperandPairNode4> items;

    private ConstraintItemKind constraintKind;

    public ConstraintNode(TextRange range)
        : base(range)
    {
    }

    internal bool GetIsEnabled()
    {
        return isEnabled;
    }

    internal void SetIsEnabled(bool value)
    {
        isEnabled = value;
    }

    internal ConstraintItemKind GetConstraintKind()
    {
        return constraintKind;
    }

    internal void SetConstraintKind(ConstraintItemKind value)
    {
        constraintKind = value;
    }

    public override string NodeName => StringResolver.GetString(-322620534);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Constraint != null)
            visitor.Visit(Constraint);
        if (Items != null)
        {
            foreach (var item in Items)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
