/// <summary>
/// Immutable record holding a table name and qualified column names.
/// </summary>
public sealed record TableReference {
    public string Name { get; init; }

    public Meta.QualifiedName[] Columns { get; init; }
}
