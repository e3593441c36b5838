/*
 * Records a reference that matched several candidates, keeping the candidate contexts, which
 * SetContexts can replace wholesale.
 */
namespace Parser.Base.Binding;

/// <summary>A reference that resolves to more than one candidate.</summary>
public class AmbiguousReference : InvalidReference
{
    private ContextInfo[] _contextInfos;

    internal AmbiguousReference(Meta.FullyQualifiedName reference, TextRange range, InvalidReferenceType type, IEnumerable<ContextInfo> contextInfos) : base(reference, range, type)
    {
        // The spread builds a new array, so later changes to the source sequence don't affect it.
        _contextInfos = [.. contextInfos];
    }

    internal ContextInfo[] GetContexts() => _contextInfos;

    internal void SetContexts(ContextInfo[] value) => _contextInfos = value;

    public override string ToString() => $"{Reference}:{Type}:{Range}";
}
