using Meta;
using Parser.Base.Interfaces;

namespace Parser.Base;

/// <summary>
/// Models any search results for a given scope,
/// that match a given name / type if a type is known
/// </summary>
public sealed record PackageObjectInfo(
    FullyQualifiedName? Name,
    MetadataObjectType? Type,
    TextRange Range,
    IReadOnlyList<ParameterSignatureInfo>? Parameters = null);
