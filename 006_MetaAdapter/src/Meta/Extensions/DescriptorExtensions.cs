/*
 * IsNstDescriptor, which QualifiedName asks before it delimits a name part: a part
 * that starts with '$' is an engine's pseudo-column or descriptor ($IDENTITY, $ROWGUID, $node_id,
 * ...), which must stay bare.
 */
namespace Meta.Extensions;

public static class DescriptorExtensions
{
    public static bool IsNstDescriptor(this string? part) => part is { Length: > 1 } && part[0] == '$';
}
