using System.Runtime.Serialization;

namespace Util;

/// <summary>An enumeration of quote escape types.</summary>
public enum QuoteEscape
{
    /// <summary>
    /// The default option: Escape quotes using double quotes.
    /// </summary>
    [EnumMember(Value = nameof(Double))]
    Double = 0,

    /// <summary>
    /// Escape using backslash.
    /// </summary>
    [EnumMember(Value = nameof(Backslash))]
    Backslash = 1,

    /// <summary>
    /// Escape both.
    /// </summary>
    [EnumMember(Value = nameof(Both))]
    Both = 2
}
