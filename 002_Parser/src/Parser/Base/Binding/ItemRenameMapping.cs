/*
 * Pairs an item's name with its target name; both are set at initialization.
 */
namespace Parser.Base.Binding;

public record ItemRenameMapping
{
    public string Name { get; init; }

    public string TargetName { get; init; }
}
