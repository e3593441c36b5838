/*
 * Represents a schema by its qualified name, with optional definition text and a mapped form.
 * ToReport returns the definition as it is, which can be null.
 */
using System.Diagnostics.CodeAnalysis;
using Meta.Interfaces;

namespace Meta.Model;

public class Schema : IDatabaseObject
{
    public Schema([AllowNull] string name)
    {
        Name = new QualifiedName(name, false);
    }

    public Schema(QualifiedName name)
    {
        Name = name;
    }

    public QualifiedName Name
    {
        get => _name;
        // Init-only, so the name can be set only by the constructors or an object initializer.
        init => _name = value;
    }

    public string? Definition { get => _definition; set => _definition = value; }

    public string? DefinitionMapped { get => _definitionMapped; set => _definitionMapped = value; }

    public string ToReport()
    {
        return Definition;
    }

    #region Private

    private readonly QualifiedName _name;
    private string? _definition;
    private string? _definitionMapped;

    #endregion
}
