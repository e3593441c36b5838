using System;
using System.Collections.Generic;
using Parser.Base.Interfaces;

namespace Parser.Base;

/// <summary>
/// Per-engine extraction contract consumed by the engine-neutral
/// assessment passes. Each engine supplies an implementation that
/// classifies the nodes of its own dialect.
/// </summary>
public interface IEngineAssessmentExtractor
{
    /// <summary>
    /// Classify a node as a high-cost mutation. Returns <c>null</c> when the node is
    /// not such a mutation under this engine's dialect.
    /// </summary>
    Nullable<HighCostKind> ClassifyHighCost(AstNode node);

    /// <summary>
    /// Extract every privilege-assignment node ("grant") in <paramref name="node"/>.
    /// Returns an empty list when the node is not a grant.
    /// </summary>
    IReadOnlyList<GrantReference> ExtractGrants(AstNode node);

    /// <summary>
    /// Extract a single sequence-reference node, or <c>null</c> when the node is not one.
    /// </summary>
    Nullable<SequenceReference> ExtractSequence(AstNode node);

    /// <summary>
    /// Classify a name node as a built-in reference. Returns <c>null</c> by default.
    /// </summary>
    Nullable<BuiltInKind> ClassifyUnboundBuiltIn(INameNode name) => null;
}
