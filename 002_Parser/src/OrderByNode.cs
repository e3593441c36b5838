/*
 * Holds an ordered list of order-by items and converts to and from the dialect-neutral
 * OrderByClause, keeping the span and the item order in both directions.
 */
using Parser.Base;
using Parser.Omni.Ast;
using System.Linq;
using System.Runtime.CompilerServices;

internal sealed class OrderByNode : AstNode
{
    private OwnedList<OrderByItem> _items;

    /// <summary>
    /// Reuses the clause's span and wraps each neutral item in a new OrderByItem, appending them in
    /// clause order.
    /// </summary>
    internal OrderByNode( OrderByClause clause )
        : this( clause.TextRange )
    {
        this.Items.AddRange( clause.Items.Select( item => new OrderByItem( item ) ) );
    }

    public OrderByNode( TextRange span )
        : base( span )
    {
    }

    internal OrderByClause ToOrderByClause()
    {
        // No item is filtered out here, so the result has exactly one neutral item per entry in
        // Items, in the same order.
        return new OrderByClause( TextRange )
        {
            Items = this.Items
                .Select( a => a.ToOmni() )
                .ToArray()
        };
    }

    [Child]
    internal OwnedList<OrderByItem> Items
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => this._items ??= new OwnedList<OrderByItem>( this );
    }

    public override string NodeName => StringResolver.GetString(-322516223);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Items != null ) foreach( var child in this.Items ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
