/*
 * Extends PairStatement with an owned list of schema element values. Visitors get the values
 * first, then whatever PairStatement exposes through its own AcceptChildren.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class ValueListNode : PairStatement
{
    #region Children

    private OwnedList<SchemaElementNode> _values;

    [Child]
    internal OwnedList<SchemaElementNode> Values
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => this._values ??= new OwnedList<SchemaElementNode>( this );
    }

    #endregion

    public ValueListNode( TextRange span )
        : base( span )
    {
    }

    public override string NodeName => StringResolver.GetString(-322514562);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Reading Values creates the list if it is absent, and null entries are skipped.
        if( this.Values != null ) foreach( var child in this.Values ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
