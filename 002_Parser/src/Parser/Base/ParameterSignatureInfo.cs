/*
 * Record pairing a parameter's type text with its direction mode.
 */
using Meta;
using Parser.Base.Interfaces;

namespace Parser.Base;

public sealed record ParameterSignatureInfo(
    string Type,
    SignatureParameterMode Direction)
    : IParameterSignature;
