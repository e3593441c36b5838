/*
 * Holds four optional string parts of a name and gives them value semantics. Two instances are
 * equal, and hash alike, when all four parts match under ordinal, case-sensitive comparison, with
 * null matching only null. Each part has its own setter, and any change alters GetHashCode, so an
 * instance must not change while it is a key in a hashed collection. FormatParts and ToString
 * render the parts between resource-defined labels.
 */
using System.Runtime.CompilerServices;
using System.Text;

public sealed class NamePath : IEquatable<NamePath>
{
    private string _firstPart;
    private string _secondPart;
    private string _thirdPart;
    private string _fourthPart;
    /// <summary>
    /// Copies all four references. Strings are immutable, so the clone is fully independent of the
    /// original.
    /// </summary>
    protected NamePath(NamePath original)
    {
        _firstPart = original._firstPart;
        _secondPart = original._secondPart;
        _thirdPart = original._thirdPart;
        _fourthPart = original._fourthPart;
    }
    public NamePath()
    {
    }
    protected Type EqualityContract => typeof(NamePath);
    public string GetFirstPart()
    {
        return _firstPart;
    }
    public void SetFirstPart(string value)
    {
        _firstPart = value;
    }
    public string GetSecondPart()
    {
        return _secondPart;
    }
    public void SetSecondPart(string value)
    {
        _secondPart = value;
    }
    public string GetThirdPart()
    {
        return _thirdPart;
    }
    public void SetThirdPart(string value)
    {
        _thirdPart = value;
    }
    public string GetFourthPart()
    {
        return _fourthPart;
    }
    public void SetFourthPart(string value)
    {
        _fourthPart = value;
    }
    /// <summary>
    /// A null part becomes empty text in the concatenation, so a missing part leaves two separators
    /// next to each other.
    /// </summary>
    public string FormatParts()
    {
        return ResourceStrings.GetString(-1948834734) + GetFirstPart()
            + ResourceStrings.GetString(-1948833980) + GetSecondPart()
            + ResourceStrings.GetString(-1948832716) + GetThirdPart()
            + ResourceStrings.GetString(-1948834700) + GetFourthPart()
            + ResourceStrings.GetString(-1948834796);
    }
    public override string ToString()
    {
        StringBuilder builder = new StringBuilder(ResourceStrings.GetString(-1948834757));
        builder.Append(ResourceStrings.GetString(-1948799053));
        // PrintMembers always returns true, so a space always comes before the closing brace.
        if (PrintMembers(builder))
        {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    protected bool PrintMembers(StringBuilder builder)
    {
        // Throws InsufficientExecutionStackException when the stack is nearly exhausted, instead
        // of overflowing it.
        RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(ResourceStrings.GetString(-1948834680));
        builder.Append((object?)GetFirstPart());
        builder.Append(ResourceStrings.GetString(-1948832429));
        builder.Append((object?)GetSecondPart());
        builder.Append(ResourceStrings.GetString(-1948799659));
        builder.Append((object?)GetThirdPart());
        builder.Append(ResourceStrings.GetString(-1948832583));
        builder.Append((object?)GetFourthPart());
        return true;
    }
    public static bool operator !=(NamePath left, NamePath right)
    {
        return !(left == right);
    }
    public static bool operator ==(NamePath left, NamePath right)
    {
        // Two nulls are equal through ReferenceEquals. A null left operand with a non-null right
        // operand is unequal without calling Equals.
        return object.ReferenceEquals(left, right) || ((object)left != null && left.Equals(right));
    }
    public override int GetHashCode()
    {
        // Starts from the type's hash and, for each part in order, multiplies the running value by
        // the constant and adds the part's hash. Null parts hash as zero, and overflow wraps.
        return ((((EqualityComparer<Type>.Default.GetHashCode(EqualityContract) * -1521134295) + EqualityComparer<string>.Default.GetHashCode(_firstPart)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_secondPart)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_thirdPart)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(_fourthPart);
    }
    public override bool Equals(object? obj)
    {
        return Equals(obj as NamePath);
    }
    public bool Equals(NamePath? other)
    {
        // The contract check means only NamePath instances can compare equal. The parts are then
        // compared in order, stopping at the first mismatch.
        return object.ReferenceEquals(this, other) || ((object)other != null && EqualityContract == other.EqualityContract && EqualityComparer<string>.Default.Equals(_firstPart, other._firstPart) && EqualityComparer<string>.Default.Equals(_secondPart, other._secondPart) && EqualityComparer<string>.Default.Equals(_thirdPart, other._thirdPart) && EqualityComparer<string>.Default.Equals(_fourthPart, other._fourthPart));
    }
    public NamePath Clone()
    {
        return new NamePath(this);
    }
}
