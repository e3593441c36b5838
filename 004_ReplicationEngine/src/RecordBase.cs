/// <summary>
/// Serves as the abstract base for copyable records that carry a sequence number, optional row
/// limits, a timeout, a label, a name and a description. Equality, hashing and text output
/// all walk the same seven fields, led by RecordType, so a subclass that overrides RecordType never
/// equals an instance of another class holding the same values. Derived types implement Clone. The
/// protected copy constructor copies every field.
/// </summary>
public abstract class RecordBase : IEquatable<RecordBase?>
{
    private int _sequenceNumber;
    private int? _maxRows;
    private int? _skipRows;
    private int? _timeoutSeconds;
    private string? _label;
    private string? _description;

    /// <summary>
    /// Feeds both Equals and GetHashCode, so overriding it in a subclass keeps instances of
    /// different classes from matching.
    /// </summary>
    protected virtual System.Type RecordType
    {
        get
        {
            return typeof(RecordBase);
        }
    }

    public int GetSequenceNumber()
    {
        return _sequenceNumber;
    }

    public void SetSequenceNumber(int value)
    {
        _sequenceNumber = value;
    }

    public int? GetMaxRows()
    {
        return _maxRows;
    }

    public void SetMaxRows(int? value)
    {
        _maxRows = value;
    }

    public int? GetSkipRows()
    {
        return _skipRows;
    }

    public void SetSkipRows(int? value)
    {
        _skipRows = value;
    }

    public int? GetTimeoutSeconds()
    {
        return _timeoutSeconds;
    }

    public void SetTimeoutSeconds(int? value)
    {
        _timeoutSeconds = value;
    }

    public string? GetLabel()
    {
        return _label;
    }

    public void SetLabel(string? value)
    {
        _label = value;
    }

    // Settable: the workers and the loader fill a new record's name after creating it.
    public string Name
    {
        get;
        set;
    }

    public string? GetDescription()
    {
        return _description;
    }

    public void SetDescription(string? value)
    {
        _description = value;
    }

    /// <summary>
    /// The output is a fixed prefix, an opening piece, the fields, then a space and a closing
    /// brace. The space is always added because AppendFields here returns true.
    /// </summary>
    public override string ToString()
    {
        System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948782286));
        stringBuilder.Append(ResourceStrings.GetString(-1948799053));
        if (AppendFields(stringBuilder))
        {
            stringBuilder.Append(' ');
        }
        stringBuilder.Append('}');
        return stringBuilder.ToString();
    }

    protected virtual bool AppendFields(System.Text.StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException instead of overflowing the stack when nested
        // records recurse too deeply through ToString.
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948780833));
        builder.Append(GetSequenceNumber().ToString());
        builder.Append(ResourceStrings.GetString(-1948780850));
        // An unset count appends empty text, because a null Nullable<int> converts to an empty
        // string.
        builder.Append(GetMaxRows().ToString());
        builder.Append(ResourceStrings.GetString(-1948780812));
        builder.Append(GetSkipRows().ToString());
        builder.Append(ResourceStrings.GetString(-1948780831));
        builder.Append(GetTimeoutSeconds().ToString());
        builder.Append(ResourceStrings.GetString(-1948780913));
        builder.Append(GetLabel());
        builder.Append(ResourceStrings.GetString(-1948797923));
        builder.Append(Name);
        builder.Append(ResourceStrings.GetString(-1948780869));
        builder.Append(GetDescription());
        return true;
    }

    public static bool operator !=(RecordBase? left, RecordBase? right)
    {
        return !(left == right);
    }

    public static bool operator ==(RecordBase? left, RecordBase? right)
    {
        // Two nulls or the same reference are equal. A null left operand with a non-null right one
        // gives false without calling Equals.
        return (object?)left == right || (left != null && left.Equals(right));
    }

    public override int GetHashCode()
    {
        // Seeds with the RecordType hash, then for each field in Equals order multiplies by
        // -1521134295 and adds the field hash. Overflow wraps in the default unchecked context,
        // and null strings hash as 0. The field list must stay in step with Equals.
        return ((((((System.Collections.Generic.EqualityComparer<System.Type?>.Default.GetHashCode(RecordType) * -1521134295 + System.Collections.Generic.EqualityComparer<int>.Default.GetHashCode(_sequenceNumber)) * -1521134295 + System.Collections.Generic.EqualityComparer<int?>.Default.GetHashCode(_maxRows)) * -1521134295 + System.Collections.Generic.EqualityComparer<int?>.Default.GetHashCode(_skipRows)) * -1521134295 + System.Collections.Generic.EqualityComparer<int?>.Default.GetHashCode(_timeoutSeconds)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_label!)) * -1521134295 + System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(Name)) * -1521134295 + System.Collections.Generic.EqualityComparer<string?>.Default.GetHashCode(_description!);
    }

    public override bool Equals(System.Object? obj)
    {
        return Equals(obj as RecordBase);
    }

    public virtual bool Equals(RecordBase? other)
    {
        // Checks reference equality first, then null and RecordType, then each field in turn.
        // Strings compare ordinally and case-sensitively, so a label differing only in case makes
        // two records unequal.
        return (object?)this == other || ((object?)other != null && RecordType == other.RecordType && System.Collections.Generic.EqualityComparer<int>.Default.Equals(_sequenceNumber, other._sequenceNumber) && System.Collections.Generic.EqualityComparer<int?>.Default.Equals(_maxRows, other._maxRows) && System.Collections.Generic.EqualityComparer<int?>.Default.Equals(_skipRows, other._skipRows) && System.Collections.Generic.EqualityComparer<int?>.Default.Equals(_timeoutSeconds, other._timeoutSeconds) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_label, other._label) && System.Collections.Generic.EqualityComparer<string>.Default.Equals(Name, other.Name) && System.Collections.Generic.EqualityComparer<string?>.Default.Equals(_description, other._description));
    }

    [System.Diagnostics.CodeAnalysis.SetsRequiredMembers]
    protected RecordBase(RecordBase original)
    {
        // Copies field by field. All members are values or immutable strings, so the copy shares
        // nothing that can change.
        _sequenceNumber = original._sequenceNumber;
        _maxRows = original._maxRows;
        _skipRows = original._skipRows;
        _timeoutSeconds = original._timeoutSeconds;
        _label = original._label;
        Name = original.Name;
        _description = original._description;
    }

    protected RecordBase()
    {
    }

    public abstract RecordBase Clone();
}
