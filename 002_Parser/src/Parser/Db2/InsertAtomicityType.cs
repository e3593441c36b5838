/*
 * Atomicity of a multi-row insert, where Default is the zero value, so an unset field reads as
 * Default and not as Atomic.
 */
namespace Parser.Db2;

internal enum InsertAtomicityType
{
    Default,
    Atomic,
    NotAtomicContinueOnException
}
