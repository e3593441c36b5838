/*
 * Ordered list of select-list items. Setting Items links every non-null item to this node, and
 * AcceptChildren visits them in the same order, skipping nulls, then defers to the base class. A
 * null Items array means no items are visited.
 */
namespace Parser.Omni.Ast;

public sealed class SelectList : AstNode
{
    private SelectListItem[]? _items;

    public SelectList( TextRange textRange ) : base( textRange ) { }

    [Child]
    public SelectListItem[]? Items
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

    public override string NodeName => nameof( SelectList );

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
