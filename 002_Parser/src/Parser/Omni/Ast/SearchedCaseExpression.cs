/*
 * Represents a searched CASE expression as two expression arrays plus an optional else result.
 * Nothing here checks that Expressions and Results have equal length or pairs them by index. Each
 * non-null element is linked to this node when its array is set.
 */
namespace Parser.Omni.Ast;

public sealed class SearchedCaseExpression : Expression
{
    private Expression[]? _expressions;
    private Expression[]? _results;
    private Expression? _elseResult;

    public SearchedCaseExpression( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression[]? Expressions
    {
        get => _expressions;
        init
        {
            _expressions = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    [Child]
    public Expression[]? Results
    {
        get => _results;
        init
        {
            _results = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    [Child]
    public Expression? ElseResult
    {
        get => _elseResult;
        init
        {
            _elseResult = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( SearchedCaseExpression );

    /// <summary>
    /// Traversal order differs from declaration order: ElseResult first, then all Expressions, then
    /// all Results. For two branches a visitor sees else, e1, e2, r1, r2, not interleaved pairs.
    /// </summary>
    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( ElseResult != null ) visitor.Visit( ElseResult );
        if( Expressions != null )
        {
            foreach( var c in Expressions )
            {
                if( c != null ) visitor.Visit( c );
            }
        }
        if( Results != null )
        {
            foreach( var i in Results )
            {
                if( i != null ) visitor.Visit( i );
            }
        }
        base.AcceptChildren( ref visitor );
    }
}
