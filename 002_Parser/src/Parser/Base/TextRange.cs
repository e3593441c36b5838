/*
 * A span of the source text, from Offset up to EndOffset (exclusive). It is a mutable value:
 * AstNode keeps one in a field and its StartOffset/EndOffset setters write into it, so a node's
 * range can be widened after the node is built. Empty is the zero-length range at offset 0.
 */
namespace Parser.Base;

public struct TextRange : IEquatable<TextRange>
{
    public int Offset;
    public int EndOffset;

    public TextRange(int offset, int endOffset)
    {
        this.Offset = offset;
        this.EndOffset = endOffset;
    }

    public static TextRange Empty => default;

    public readonly int Length => this.EndOffset - this.Offset;

    public readonly bool IsEmpty => this.Length == 0;

    /// <summary>
    /// True when the offset lies inside the range; the end offset itself is outside.
    /// </summary>
    public readonly bool Contains(int offset) => offset >= this.Offset && offset < this.EndOffset;

    /// <summary>
    /// The smallest range that covers both ranges.
    /// </summary>
    public readonly TextRange MergeWith(TextRange other)
        => new(Math.Min(this.Offset, other.Offset), Math.Max(this.EndOffset, other.EndOffset));

    /// <summary>
    /// The smallest range that covers all the given ranges; Empty when there are none.
    /// </summary>
    public static TextRange Merge(IEnumerable<TextRange> ranges)
    {
        TextRange? result = null;
        foreach (var range in ranges)
            result = result is { } r ? r.MergeWith(range) : range;
        return result ?? Empty;
    }

    /// <summary>
    /// The same start, with the end moved left by the given number of characters.
    /// </summary>
    public readonly TextRange ShrankRightBy(int count) => new(this.Offset, this.EndOffset - count);

    /// <summary>
    /// The same length, shifted by delta characters (left when negative).
    /// </summary>
    public readonly TextRange MovedBy(int delta) => new(this.Offset + delta, this.EndOffset + delta);

    /// <summary>
    /// The whole lines of the script that the range touches, from the start of the line holding
    /// Offset to the end of the line holding EndOffset.
    /// </summary>
    public static string AsLines(string script, TextRange range)
    {
        if (string.IsNullOrEmpty(script))
            return string.Empty;
        var start = Math.Clamp(range.Offset, 0, script.Length);
        var end = Math.Clamp(range.EndOffset, start, script.Length);
        var lineStart = start == 0 ? 0 : script.LastIndexOf('\n', start - 1) + 1;
        var lineEnd = end < script.Length ? script.IndexOf('\n', end) : -1;
        if (lineEnd < 0) lineEnd = script.Length;
        return script[lineStart..lineEnd].TrimEnd('\r');
    }

    public readonly bool Equals(TextRange other) => this.Offset == other.Offset && this.EndOffset == other.EndOffset;

    public override readonly bool Equals(object obj) => obj is TextRange other && Equals(other);

    public override readonly int GetHashCode() => HashCode.Combine(this.Offset, this.EndOffset);

    public static bool operator ==(TextRange left, TextRange right) => left.Equals(right);

    public static bool operator !=(TextRange left, TextRange right) => !left.Equals(right);

    public override readonly string ToString() => $"{this.Offset}..{this.EndOffset}";
}
