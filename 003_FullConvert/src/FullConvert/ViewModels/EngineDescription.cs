/*
 * Pairs an engine type with its display name, computed once at construction.
 */

namespace FullConvert.ViewModels;

public record EngineDescription(Meta.EngineType Type)
{
	public string Name { get; } = Meta.BaseEngine.NameFromType(Type);
}
