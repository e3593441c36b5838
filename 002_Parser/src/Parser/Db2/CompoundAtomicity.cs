/*
 * Atomicity of a compound block, where NotSpecified is the zero default and is distinct from an
 * explicit NotAtomic.
 */
namespace Parser.Db2;

internal enum CompoundAtomicity
{
    NotSpecified,
    Atomic,
    NotAtomic
}
