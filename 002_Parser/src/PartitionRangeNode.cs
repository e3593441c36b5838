/*
 * Describes a T-SQL partition range: its range type, an optional column and an ordered list of
 * boundary expressions.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class PartitionRangeNode : AstNode
{
    private PartitionRangeType RangeType;
    private OwnedList<SqlExpression> Boundaries;

    /// <summary>
    /// The boundary list is created in the constructor, so GetBoundaries never returns null. Its
    /// setter is private, so no caller can replace the list.
    /// </summary>
    internal PartitionRangeNode(TextRange location) : base(location) => SetBoundaries(new(this));

    internal PartitionRangeType GetRangeType() => RangeType;
    internal void SetRangeType(PartitionRangeType val) => RangeType = val;

    [Child]
    internal SimpleName? Column { get; set { field = value; value?.SetParentNode(this); } }

    internal OwnedList<SqlExpression> GetBoundaries() => Boundaries;
    private void SetBoundaries(OwnedList<SqlExpression> val) => Boundaries = val;

    public override string NodeName => StringResolver.GetString(-322563184);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if(Column != null) visitor.Visit(Column);
        // Boundaries are visited after the column, in list order, and null entries are skipped.
        if(GetBoundaries() != null) foreach(var child in GetBoundaries())
        {
            if(child != null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
}
