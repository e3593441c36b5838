/// <summary>
/// A sealed record that adds no members to RecordBase.
/// </summary>
public sealed class DerivedRecord : RecordBase
{
    public override DerivedRecord Clone() => (DerivedRecord)MemberwiseClone();
}
