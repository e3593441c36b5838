/*
 * Contract for a column default: a kind, optional literal text, boolean and emptiness checks, and
 * cloning under a new formatter.
 */
namespace Meta.Interfaces;

public interface IDefaultValue
{
    DefaultValueType Type { get; set; }

    bool IsLiteral { get; }

    string? LiteralString { get; set; }

    bool IsLiteralBoolTrue { get; }
    bool IsLiteralBoolFalse { get; }
    bool Empty { get; }

    void Clear();

    bool Equals(DefaultValue? other);

    IDefaultValue Clone(IUnderstandsDefaultValue formatter);
}
