/*
 * One column of a key, index, ORDER or WITHIN GROUP list: Constraint is the column's multi-part
 * name and the flag marks a descending column (DESC). The parsers set both, the printers write the
 * name and, when flagged, the DESC keyword, and the Omni converter maps the pair to a descendable
 * expression.
 */
using Parser.Base;

internal sealed class ConstraintEntry : AstNode
{
    private FullyQualifiedNameNode _constraint;
    private bool _flagged;

    public ConstraintEntry(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FullyQualifiedNameNode Constraint
    {
        get => _constraint;
        set { _constraint = value; value?.SetParentNode(this); }
    }

    internal bool GetFlagged() => _flagged;

    internal void SetFlagged(bool value) => _flagged = value;

    internal static ConstraintEntry Create(FullyQualifiedNameNode constraint, bool flagged)
    {
        var entry = new ConstraintEntry(TextRange.Empty) { Constraint = constraint };
        entry.SetFlagged(flagged);
        return entry;
    }

    public override string NodeName => nameof(ConstraintEntry);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Constraint != null)
            visitor.Visit(Constraint);
        base.AcceptChildren(ref visitor);
    }
}
