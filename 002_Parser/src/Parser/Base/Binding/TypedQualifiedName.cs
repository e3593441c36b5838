/*
 * Record pairing a fully qualified name with its context type, compared by value.
 */
using Meta;

namespace Parser.Base.Binding;

public record TypedQualifiedName
{
  public FullyQualifiedName Name { get; init; } = default!;
  public ContextType Type { get; init; }
}
