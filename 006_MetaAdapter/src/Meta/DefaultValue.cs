/*
 * Holds a column default as a kind plus optional literal text. The LiteralString setter keeps the
 * two in step: non-empty text sets the kind to LiteralString, while null or empty text clears
 * both. Equality, emptiness and the boolean checks all read from these two fields.
 */
using System;
using Meta.Interfaces;
using Util;
using Util.Extensions;

namespace Meta;

public class DefaultValue(IUnderstandsDefaultValue formatter) : IDefaultValue, IEquatable<DefaultValue>
{
    private string? _literalString;
    private readonly IUnderstandsDefaultValue _formatter = formatter;
    private DefaultValueType _type = DefaultValueType.None;

#pragma warning disable CA1311

    public DefaultValue(IUnderstandsDefaultValue formatter, string literalValue) : this(formatter)
    {
        LiteralString = literalValue;
    }

    #region Overrides of IDefaultValue

    /// <inheritdoc />
    public bool Equals(DefaultValue? other)
    {
        if (Type != other?.Type)
        {
            return false;
        }

        // Kinds other than literal compare by Type alone; literals also need equal text, compared
        // ordinally.
        return Type != DefaultValueType.LiteralString || LiteralString == other.LiteralString;
    }

    /// <inheritdoc />
    public DefaultValueType Type
    {
        get
        {
            return _type;
        }

        set
        {
            _type = value;
        }
    }

    /// <summary>
    /// Also true when Type was set to LiteralString directly without any text.
    /// </summary>
    public bool Empty => Type == DefaultValueType.None || (IsLiteral && LiteralString.IsNullOrEmpty());

    public void Clear()
    {
        Type = DefaultValueType.None;
        _literalString = null;
    }

    /// <inheritdoc />
    public IDefaultValue Clone(IUnderstandsDefaultValue newFormatter)
    {
        // Copies the fields directly and skips the setter, so a literal kind with empty text is
        // copied as it is.
        return new DefaultValue(newFormatter)
        {
            Type = Type,
            _literalString = _literalString
        };
    }

    /// <inheritdoc />
    public bool IsLiteral => Type == DefaultValueType.LiteralString;

    /// <inheritdoc />
    public string? LiteralString
    {
        get
        {
            return _literalString;
        }

        set
        {
            if (value.IsNullOrEmpty())
            {
                Clear();
                return;
            }

            _literalString = value;
            Type = DefaultValueType.LiteralString;
        }
    }

    public override string? ToString()
    {
        return LiteralString;
    }

    /// <summary>
    /// Both checks are false when the text does not convert to a boolean, because a null result
    /// equals neither true nor false.
    /// </summary>
    public bool IsLiteralBoolTrue => IsLiteral && LiteralString.ToBoolNullable() == true;

    public bool IsLiteralBoolFalse => IsLiteral && LiteralString.ToBoolNullable() == false;

    #endregion
}
