using MetaAdapter.Base.Model;

/// <summary>
/// An immutable record pairing a QualifiedNameModel with a text.
/// </summary>
internal sealed record QualifiedNameBinding(QualifiedNameModel QualifiedName, string Text);
