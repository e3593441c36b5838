/*
 * Older names an enum member was saved under; enum parsing (StringExtensions) accepts them too.
 */
namespace Util.Attributes;

[AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
public sealed class EnumMemberFallbackAttribute : Attribute
{
    public EnumMemberFallbackAttribute(params string[] stringValuesFallback) => StringValuesFallback = stringValuesFallback ?? [];

    /// <summary>The older names.</summary>
    public string[] StringValuesFallback { get; }
}
