/*
 * InvalidReference subtype with no members of its own; its internal constructor forwards
 * everything to the base.
 */
using Meta;

namespace Parser.Base.Binding;

public class UnknownReference : InvalidReference
{
  internal UnknownReference(
    FullyQualifiedName name,
    TextRange textRange,
    InvalidReferenceType invalidityType)
    : base(name, textRange, invalidityType)
  { }
}
