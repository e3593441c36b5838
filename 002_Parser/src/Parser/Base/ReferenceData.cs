/*
 * Record tying a name node to an operator type and start and end names.
 */
using Meta;
using Parser.Base.Interfaces;

namespace Parser.Base;

public sealed record ReferenceData(
    INameNode Name,
    ParameterOperatorType? Type,
    FullyQualifiedName Start,
    FullyQualifiedName End);
