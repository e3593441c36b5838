/*
 * A routine parameter as a signature sees it: its type text and its direction.
 */
namespace Parser.Base.Interfaces;

public interface IParameterSignature
{
    string Type { get; }

    SignatureParameterMode Direction { get; }
}
