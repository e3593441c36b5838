/*
 * What an invalid reference failed to find: a plain reference (the default, left out of its text
 * form), an object, or a column.
 */
namespace Parser.Base.Binding;

public enum InvalidReferenceType
{
    Reference,
    Object,
    Column,
}
