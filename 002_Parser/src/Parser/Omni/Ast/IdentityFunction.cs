/*
 * Represents the IDENTITY special function with its seed and increment arguments, each linked back
 * to this node on init. AcceptChildren visits the seed before the increment, skipping either when
 * absent, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// IDENTITY(seed, increment) special function.
/// </summary>
public sealed class IdentityFunction : SpecificFunction
{
    public IdentityFunction(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Seed
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Increment may be set without Seed; nothing here requires both to appear.
    /// </summary>
    [Child]
    public Expression? Increment
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(IdentityFunction);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Seed is not null) visitor.Visit(Seed);
        if (Increment is not null) visitor.Visit(Increment);

        base.AcceptChildren(ref visitor);
    }
}
