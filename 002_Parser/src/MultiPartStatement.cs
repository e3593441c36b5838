/*
 * A statement node with an optional simple-name target and three independent owned lists of
 * bounds, event and add/drop child nodes. Whoever builds the tree fills the target and lists.
 * Visitors then receive the target first and each list in turn, skipping null entries, before the
 * base statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

internal sealed class MultiPartStatement : Statement
{
    #region Children

    private OwnedList<BoundsNode> _clauses;
    private OwnedList<AlterEventNode> _arguments;
    private OwnedList<AlterEventAddDropV2Node> _parameters;
    private SimpleName? _target;

    /// <summary>
    /// A non-null target is made a child of this node; assigning null only empties the slot.
    /// </summary>
    [Child]
    internal SimpleName? Target
    {
        get { return _target; }
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<BoundsNode> Clauses
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => _clauses ??= new OwnedList<BoundsNode>( this );
    }

    [Child]
    internal OwnedList<AlterEventNode> Arguments
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => _arguments ??= new OwnedList<AlterEventNode>( this );
    }

    [Child]
    internal OwnedList<AlterEventAddDropV2Node> Parameters
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => _parameters ??= new OwnedList<AlterEventAddDropV2Node>( this );
    }

    #endregion

    public MultiPartStatement( TextRange span )
        : base( span )
    {
    }

    public override string NodeName => StringResolver.GetString(-322555099);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Each list getter creates its list on first read, so walking a fresh node allocates all
        // three lists as empty lists.
        if( Target != null ) visitor.Visit( Target );
        if( Clauses != null ) foreach( var child in Clauses ) if( child != null ) visitor.Visit( child );
        if( Arguments != null ) foreach( var child in Arguments ) if( child != null ) visitor.Visit( child );
        if( Parameters != null ) foreach( var child in Parameters ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
