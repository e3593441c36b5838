/*
 * Holds the items of a SET clause as one array. Each non-null item is linked to this node when
 * Items is set. AcceptChildren visits them in array order, skipping nulls, before the base class
 * gets the visitor.
 */
namespace Parser.Omni.Ast;

public sealed class SetClause : AstNode
{
    private SetClauseItem[]? _items;

    public SetClause( TextRange textRange ) : base( textRange ) { }

    [Child]
    public SetClauseItem[]? Items
    {
        get => _items;
        init
        {
            _items = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    public override string NodeName => nameof( SetClause );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Items != null )
        {
            foreach( var c in Items )
            {
                if( c != null ) visitor.Visit( c );
            }
        }

        base.AcceptChildren( ref visitor );
    }
}
