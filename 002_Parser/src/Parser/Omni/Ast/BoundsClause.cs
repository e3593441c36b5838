/*
 * Describes the bounds of a FOR or FORALL as a Type plus up to six optional child expressions and
 * identifiers, each linked to this clause when set. Nothing here ties a Type to particular slots,
 * so any combination may be filled, and AcceptChildren visits only the non-null ones.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Определяет границы в FOR, FORALL.
/// </summary>
public sealed class BoundsClause : AstNode
{
    /// <summary>
    /// Readonly and written only through the init accessor of Type, so the kind of bounds cannot
    /// change after construction.
    /// </summary>
    private readonly BoundsClauseType _type;
    private Expression? _lowerBound;
    private Expression? _upperBound;
    private Identifier? _indicesCollection;
    private Identifier? _valuesCollection;
    private Expression? _indicesLowerBound;
    private Expression? _indicesUpperBound;

    /// <summary>
    /// The constructor does not set required members, so each of the six children must be listed in
    /// the initializer, even when null.
    /// </summary>
    [Child]
    public required Expression? LowerBound
    {
        get => _lowerBound;
        init
        {
            _lowerBound = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required Expression? UpperBound
    {
        get => _upperBound;
        init
        {
            _upperBound = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Typed as Identifier rather than Expression, so only a plain name fits here, unlike the bound
    /// slots.
    /// </summary>
    [Child]
    public required Identifier? IndicesCollection
    {
        get => _indicesCollection;
        init
        {
            _indicesCollection = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required Identifier? ValuesCollection
    {
        get => _valuesCollection;
        init
        {
            _valuesCollection = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required Expression? IndicesLowerBound
    {
        get => _indicesLowerBound;
        init
        {
            _indicesLowerBound = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    public required Expression? IndicesUpperBound
    {
        get => _indicesUpperBound;
        init
        {
            _indicesUpperBound = value;
            value?.SetParentNode(this);
        }
    }

    public BoundsClauseType Type
    {
        get => _type;
        init => _type = value;
    }

    public BoundsClause(TextRange textRange)
        : base(textRange)
    {

    }

    public override string NodeName => "границы";

    /// <summary>
    /// Order is lower, upper, indices collection, values collection, indices lower, indices upper;
    /// a null slot is simply skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (LowerBound != null)
        {
            visitor.Visit(LowerBound);
        }
        if (UpperBound != null)
        {
            visitor.Visit(UpperBound);
        }
        if (IndicesCollection != null)
        {
            visitor.Visit(IndicesCollection);
        }
        if (ValuesCollection != null)
        {
            visitor.Visit(ValuesCollection);
        }
        if (IndicesLowerBound != null)
        {
            visitor.Visit(IndicesLowerBound);
        }
        if (IndicesUpperBound != null)
        {
            visitor.Visit(IndicesUpperBound);
        }
        base.AcceptChildren(ref visitor);
    }
}
