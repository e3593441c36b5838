/*
 * A captured change that adds a change type and the inserted, updated and deleted column values to
 * the header and table held by ChangedEvent. The copy constructor, equality contract and printing
 * methods chain to the base record, so with-expressions, equality and ToString cover both levels.
 */
namespace Meta.Cdc.Event;

public sealed record CdcChangedEvent : ChangedEvent
{
    /// <summary>
    /// Used by with-expressions; SetsRequiredMembers lets this copy satisfy the required members
    /// without an initializer.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
    private CdcChangedEvent(CdcChangedEvent a) : base(a)
    {
        ChangeType = a.ChangeType;
        InsertedRow = a.InsertedRow;
        UpdatedRow = a.UpdatedRow;
        DeletedRow = a.DeletedRow;
    }
    
    public CdcChangedEvent() { }

    /// <summary>
    /// Ties equality to this exact type, so an event of another derived type never equals this one.
    /// </summary>
    protected override Type EqualityContract => typeof(CdcChangedEvent);
    public required CdcChangeType ChangeType { get; init; } = default!;
    public IReadOnlyCollection<ColumnData> InsertedRow { get; init; } = default!;
    public IReadOnlyCollection<ColumnDataChange> UpdatedRow { get; init; } = default!;
    public IReadOnlyCollection<ColumnData> DeletedRow { get; init; } = default!;

    public override string ToString()
    {
        var builder = new System.Text.StringBuilder(96);
        
        builder.Append("CdcChangedEvent");
        builder.Append(" { ");
        if (PrintMembers(builder))
            builder.Append(' ');
        builder.Append('}');
        return builder.ToString();
    }
    
    protected override bool PrintMembers(System.Text.StringBuilder builder)
    {
        // The base always returns true, so the separator is always added.
        if (base.PrintMembers(builder))
        {
            builder.Append(", ");
        }
        builder.Append("ChangeType = ");
        builder.Append(ChangeType.ToString());
        builder.Append(", InsertedRow = ");
        // Appending a collection calls its ToString, so items appear only if the collection type
        // overrides it; null appends nothing.
        builder.Append(InsertedRow);
        builder.Append(", UpdatedRow = ");
        builder.Append(UpdatedRow);
        builder.Append(", DeletedRow = ");
        builder.Append(DeletedRow);
        return true;
    }
}
