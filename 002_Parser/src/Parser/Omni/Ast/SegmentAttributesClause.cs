/*
 * Groups segment attribute items into one clause. Each non-null item is linked to this node when
 * Items is set, and visitors walk them in array order. Unlike most nodes here, the class is not
 * sealed.
 */
namespace Parser.Omni.Ast;

public class SegmentAttributesClause : AstNode
{
    private SegmentAttributesClauseItem[]? _items;

    public SegmentAttributesClause( TextRange textRange ) : base( textRange ) { }

    [Child]
    public SegmentAttributesClauseItem[]? Items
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

    public override string NodeName => nameof( SegmentAttributesClause );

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
