/*
 * Abstract base for a name that could not be bound, holding the name, where it appears in the text
 * and what kind of failure it is. Its text form leaves out the kind when that kind is plain
 * Reference.
 */

namespace Parser.Base.Binding;

public abstract class InvalidReference
{
    protected InvalidReference(Meta.FullyQualifiedName reference, TextRange range, InvalidReferenceType type)
    {
        Reference = reference;
        Range = range;
        Type = type;
    }

    public Meta.FullyQualifiedName Reference { get; }
    public TextRange Range { get; }
    public InvalidReferenceType Type { get; }
    
    public override string ToString() => 
        Type == InvalidReferenceType.Reference 
            ? Reference + StringResolver.GetString(-322508315) + Range 
            : Reference + StringResolver.GetString(-322508315) + Type + StringResolver.GetString(-322508315) + Range;
}
