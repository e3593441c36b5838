/*
 * Abstract base for change events that carries the event header and the affected table. Derived
 * records copy both through the protected copy constructor. They extend printing by overriding the
 * virtual PrintMembers and calling the base first.
 */
namespace Meta.Cdc.Event;

public abstract record ChangedEvent : ICdcEvent
{
  [System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
  protected ChangedEvent(ChangedEvent original)
  {
      Header = original.Header;
      Table = original.Table;
  }
  protected ChangedEvent() { }
  /// <summary>
  /// Derived records override this so that equality also requires the same runtime type.
  /// </summary>
  protected virtual Type EqualityContract => typeof(ChangedEvent);
    public required CdcEventHeader Header { get; init; } = default!;

    public required ObjectName Table { get; init; } = default!;

    public override string ToString()
    {
        var builder = new System.Text.StringBuilder(111);
        
        builder.Append("ChangedEvent");
        builder.Append(" { ");
        if (PrintMembers(builder))
            builder.Append(' ');
        builder.Append('}');
        return builder.ToString();
    }
    
    protected virtual bool PrintMembers(System.Text.StringBuilder builder)
    {
        builder.Append("Header = ");
        builder.Append(Header);
        builder.Append(", Table = ");
        builder.Append(Table);
        // Returning true tells callers that members were written, so they add a trailing space or
        // separator.
        return true;
    }
}
