/*
 * One entry of a search clause, holding just an optional alias identifier that is linked to this
 * node and is the only child a visitor reaches here.
 */
namespace Parser.Omni.Ast;

public sealed class SearchClauseItem : AstNode
{
    private Identifier? _alias;

    public SearchClauseItem( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Identifier? Alias
    {
        get => _alias;
        init
        {
            _alias = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( SearchClauseItem );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Alias != null ) visitor.Visit( Alias );

        base.AcceptChildren( ref visitor );
    }
}
