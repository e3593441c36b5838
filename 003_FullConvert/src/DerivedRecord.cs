/// <summary>
/// A sealed record that adds no members to RecordBase.
/// </summary>
public sealed record DerivedRecord : RecordBase;
