/// <summary>
/// A sealed record with no members, so every instance compares equal to every other.
/// </summary>
public sealed record TypeToken;
