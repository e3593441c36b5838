/*
 * Models a single-part name that also records how binding resolved it. The name is fixed through
 * init. The binding info can be attached later, once, through AssignInfo; after that, IsResolved
 * and ToString reflect it.
 */
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Base.Interfaces.Ast;
using Meta;
namespace Parser.Omni.Ast;

/// <summary>
/// Single-part Name, some identifier.
/// </summary>
/// <remarks>
/// Under normal circumstances, there are no direct objections to this class deriving from Expression.
/// </remarks>
public class Identifier : Expression, IIdentifier, INameNode
{
    private readonly string _name;

    private ContextInfo? _info;
    
    public Identifier(TextRange textRange)
        : base(textRange)
    {
    }

    public string Name
    {
        get => _name;
        init => _name = value;
    }

    /// <summary>
    /// Holds information about the resolution of the object and plays a key role in the binding.
    /// </summary>
    public ContextInfo? Info
    {
        get => _info;
        set => _info = value;
    }

    /// <summary>
    /// Represents true if resolution was successful.
    /// </summary>
    public bool IsResolved => _info is { ResolvedAs: not ResolvedKind.Unresolved };

    public FullyQualifiedName FullName2 => new(Name, false);

    public string AsString => _name;

    /// <summary>
    /// Comparison ignores case under invariant culture rules, so an identifier named "Emp" matches
    /// "EMP" and "emp".
    /// </summary>
    public bool Is(string name) => Name.Equals(name, StringComparison.InvariantCultureIgnoreCase);

    public void AssignInfo(ContextInfo info)
    {
        // A second AssignInfo call throws instead of overwriting, so the first binding result
        // stays; the Info setter writes the field without this check.
        if (_info is not null)
            throw new Exception("Try to assign new binding info to the identifier is prohibited.");

        _info = info;
    }
    
    public override string ToString()
    {
        // For example, name "x" with no info gives "Id: x"; with info set, the info's own text is
        // appended in parentheses.
        var info = _info is null ? string.Empty : $" ({_info})";
        return "Id: " + Name + info;
    }

    public static Identifier Build(string name) => new(TextRange.Empty) { Name = name };

    public override string NodeName => nameof(Identifier);
}
