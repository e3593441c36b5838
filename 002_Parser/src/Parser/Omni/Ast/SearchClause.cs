/*
 * Models a search clause as a Type value, a list of items and an optional ordering column. Setting
 * Items links each non-null element to this node. Null elements are kept in the array but are
 * neither linked nor visited. The visitor walks the ordering column first, then the items in array
 * order.
 */
namespace Parser.Omni.Ast;

public sealed class SearchClause : AstNode
{
    private readonly SearchClauseType _type;

    private Identifier?         _orderingColumn;
    private SearchClauseItem[]? _items;

    public SearchClause( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Identifier? OrderingColumn
    {
        get => _orderingColumn;
        init
        {
            _orderingColumn = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Stored only; AcceptChildren does not pass it to the visitor.
    /// </summary>
    public SearchClauseType Type
    {
        get => _type;
        init => _type = value;
    }

    [Child]
    public SearchClauseItem[]? Items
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

    public override string NodeName => nameof( SearchClause );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( OrderingColumn != null ) visitor.Visit( OrderingColumn );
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
