/*
 * Wrapper around a single optional expression child. The expression is linked to this node on
 * initialization and is the only thing AcceptChildren visits before delegating to the base class.
 */
namespace Parser.Omni.Ast;

public sealed class SelectorValueOrDanglingPredicate : AstNode
{
    private Expression? _expression;

    public SelectorValueOrDanglingPredicate( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression? Expression
    {
        get => _expression;
        init
        {
            _expression = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( SelectorValueOrDanglingPredicate );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Expression != null ) visitor.Visit( Expression );

        base.AcceptChildren( ref visitor );
    }
}
