/*
 * Tree node with five optional children of different node types, each parented to this node when
 * assigned. AcceptChildren visits whichever are set in a fixed order: Target, Source, Condition,
 * Alternate, then Fallback. After that the base class continues, so a visitor that depends on
 * order always sees the children in that sequence.
 */
using Parser.Base;

internal sealed class ComplexExpressionNode : AstNode
{
    private PairNode6? _target;
    private IdentifierExpression? _source;
    /// <summary>
    /// Typed as the Db2 expression node, so only a Db2 expression can be placed here.
    /// </summary>
    private Parser.Db2.Ast.Expression? _condition;
    private IntervalNode2? _alternate;
    private AstFallbackNode? _fallback;

    public ComplexExpressionNode(TextRange range) : base(range)
    {
    }

    [Child]
    internal PairNode6? Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal IdentifierExpression? Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal Parser.Db2.Ast.Expression? Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [Child]
    internal IntervalNode2? Alternate
    {
        get => _alternate;
        set { _alternate = value; value?.SetParentNode(this); }
    }

    [Child]
    internal AstFallbackNode? Fallback
    {
        get => _fallback;
        set { _fallback = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic TimeSeriesInsert Node";

    /// <summary>
    /// Unset children are skipped rather than visited as null, so one walk makes between zero and
    /// five Visit calls before the base walk.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }

        if (Source != null)
        {
            visitor.Visit(Source);
        }

        if (Condition != null)
        {
            visitor.Visit(Condition);
        }

        if (Alternate != null)
        {
            visitor.Visit(Alternate);
        }

        if (Fallback != null)
        {
            visitor.Visit(Fallback);
        }

        base.AcceptChildren(ref visitor);
    }
}
