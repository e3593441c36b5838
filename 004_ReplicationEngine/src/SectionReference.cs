/*
 * Links a MetadataSection to a QualifiedName reference and adds a flagged state, a tag and a
 * deferred state. It gives the type value equality, hashing, printing and shallow cloning. Two
 * instances are equal only when all five fields match: the tag is compared ordinally, and the
 * section and reference through their default equality comparers. Fields are set individually, so
 * an instance held as a hashed key must not change.
 */
using System.Runtime.CompilerServices;
using System.Text;
using Meta;
using ReplicationEngine.WorkItems.Metadata;

public sealed class SectionReference : IEquatable<SectionReference>
{
    private MetadataSection _section;
    private bool _isFlagged;
    private string _tag;
    private bool _isDeferred;
    private QualifiedName _reference;
    /// <summary>
    /// Copies every field as it is, so the clone holds the same section and reference values as the
    /// original.
    /// </summary>
    protected SectionReference(SectionReference original)
    {
        _section = original._section;
        _isFlagged = original._isFlagged;
        _tag = original._tag;
        _isDeferred = original._isDeferred;
        _reference = original._reference;
    }
    public SectionReference()
    {
    }
    protected Type EqualityContract => typeof(SectionReference);
    public MetadataSection GetSection()
    {
        return _section;
    }
    public void SetSection(MetadataSection value)
    {
        _section = value;
    }
    public bool GetIsFlagged()
    {
        return _isFlagged;
    }
    public void SetIsFlagged(bool value)
    {
        _isFlagged = value;
    }
    public string GetTag()
    {
        return _tag;
    }
    public void SetTag(string value)
    {
        _tag = value;
    }
    public bool GetIsDeferred()
    {
        return _isDeferred;
    }
    public void SetIsDeferred(bool value)
    {
        _isDeferred = value;
    }
    public QualifiedName GetReference()
    {
        return _reference;
    }
    public void SetReference(QualifiedName value)
    {
        _reference = value;
    }
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(ResourceStrings.GetString(-1948838944));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space always comes before '}'.
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    protected bool PrintMembers(StringBuilder builder)
    {
        // Guards against deep recursion through nested ToString calls by throwing
        // InsufficientExecutionStackException before the stack overflows.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948839029));
        // Both flags are printed through ToString. The section, tag and reference go
        // through Append, which adds nothing for null.
        builder.Append((object?)GetSection());
        builder.Append(ResourceStrings.GetString(-1948797191));
        builder.Append(GetIsFlagged().ToString());
        builder.Append(ResourceStrings.GetString(-1948797211));
        builder.Append((object?)GetTag());
        builder.Append(ResourceStrings.GetString(-1948838988));
        builder.Append(GetIsDeferred().ToString());
        builder.Append(ResourceStrings.GetString(-1948837483));
        builder.Append((object?)GetReference());
        return true;
    }
    public static bool operator !=(SectionReference left, SectionReference right)
    {
        return !(left == right);
    }
    public static bool operator ==(SectionReference left, SectionReference right)
    {
        // Two nulls compare equal. A null left operand with a non-null right operand compares
        // unequal without calling Equals.
        return object.ReferenceEquals(left, right) || ((object)left != null && left.Equals(right));
    }
    public override int GetHashCode()
    {
        // Starts from the contract's hash and folds in each field in declaration order by
        // multiplying by the constant and adding. Overflow wraps.
        return (((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract) * -1521134295) + EqualityComparer<MetadataSection>.Default.GetHashCode(_section)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(_isFlagged)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_tag)) * -1521134295 + EqualityComparer<bool>.Default.GetHashCode(_isDeferred)) * -1521134295 + EqualityComparer<QualifiedName>.Default.GetHashCode(_reference);
    }
    public override bool Equals(object? obj)
    {
        return Equals(obj as SectionReference);
    }
    public bool Equals(SectionReference? other)
    {
        // The contract check keeps other types from matching. Comparison stops at the first field
        // that differs.
        return object.ReferenceEquals(this, other) || ((object)other != null && EqualityContract == other.EqualityContract && EqualityComparer<MetadataSection>.Default.Equals(_section, other._section) && EqualityComparer<bool>.Default.Equals(_isFlagged, other._isFlagged) && EqualityComparer<string>.Default.Equals(_tag, other._tag) && EqualityComparer<bool>.Default.Equals(_isDeferred, other._isDeferred) && EqualityComparer<QualifiedName>.Default.Equals(_reference, other._reference));
    }
    /// <summary>
    /// Makes a shallow copy through the protected copy constructor.
    /// </summary>
    public SectionReference Clone()
    {
        return new SectionReference(this);
    }
}
