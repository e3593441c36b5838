/// <summary>
/// Declares a sealed class with no members, fields or behaviour.
/// </summary>
public sealed class EngineDiscovery {
}
