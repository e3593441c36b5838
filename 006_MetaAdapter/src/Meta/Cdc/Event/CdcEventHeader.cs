/*
 * Header attached to every change event: database name, transaction id, sequence number and an
 * optional timestamp, with a shared empty instance. ToString wraps the output of PrintMembers in
 * the type name and braces.
 */
namespace Meta.Cdc.Event;

public record CdcEventHeader(string? DatabaseName, string TransactionId, long EventSequenceNumber, DateTime? Timestamp = null)
{
    protected virtual Type EqualityContract => typeof(CdcEventHeader);
    /// <summary>
    /// Created once and shared; with value equality, any header holding the same four values equals
    /// it.
    /// </summary>
    public static CdcEventHeader Empty { get; } = new CdcEventHeader(null, "", 0, null);

    protected virtual bool PrintMembers(System.Text.StringBuilder builder)
    {
        builder.Append("DatabaseName = ");
        // A null database name appends nothing, leaving the label followed by no value.
        builder.Append(DatabaseName);
        builder.Append(", TransactionId = ");
        builder.Append(TransactionId);
        builder.Append(", EventSequenceNumber = ");
        builder.Append(EventSequenceNumber.ToString());
        builder.Append(", Timestamp = ");
        // A missing timestamp prints as an empty string; a present one uses the current culture's
        // format.
        builder.Append(Timestamp.ToString());
        return true;
    }

    public override string ToString()
    {
        var builder = new System.Text.StringBuilder(116);
        
        builder.Append("CdcEventHeader");
        builder.Append(" { ");
        if (PrintMembers(builder))
            builder.Append(' ');
        builder.Append('}');
        return builder.ToString();
    }
}
