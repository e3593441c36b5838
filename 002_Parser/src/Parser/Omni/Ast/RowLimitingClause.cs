/*
 * Holds a row-limiting clause as an optional offset expression, an optional count expression and a
 * percent flag. Each expression set in the initializer is linked to this node as its parent, and a
 * visitor walks the offset before the count.
 */
namespace Parser.Omni.Ast;

public sealed class RowLimitingClause : AstNode
{
    private readonly bool   _percent;
    private          Expression? _offset;
    private          Expression? _count;

    public RowLimitingClause( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression? Offset
    {
        get => _offset;
        set
        {
            _offset = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? Count
    {
        get => _count;
        set
        {
            _count = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Plain flag, not a child node, so it is never linked or visited; it stays false unless set in
    /// the initializer.
    /// </summary>
    public bool Percent
    {
        get => _percent;
        init => _percent = value;
    }

    public override string NodeName => nameof( RowLimitingClause );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Offset != null ) visitor.Visit( Offset );
        if( Count != null ) visitor.Visit( Count );

        base.AcceptChildren( ref visitor );
    }
}
