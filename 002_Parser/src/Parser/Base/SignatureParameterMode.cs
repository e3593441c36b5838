/*
 * The direction of a routine parameter in a signature.
 */
namespace Parser.Base;

public enum SignatureParameterMode
{
    In,
    Out,
    InOut,
}
