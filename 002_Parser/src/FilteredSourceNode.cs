/*
 * Groups three optional child slots: an identifier target, a data type source and a LOB storage
 * options filter. Each is made a child of this node when set non-null, and they are visited in
 * that order before the base children.
 */
using Parser.Base;

internal sealed class FilteredSourceNode : AstNode
{
    #region  Children

    private IdentifierExpression? _target;
    private DataTypeNode? _source;
    private LobStorageOptionsNode? _filter;

    #endregion

    public FilteredSourceNode( TextRange span )
        : base( span )
    {
    }

    [Child]
    internal IdentifierExpression? Target
    {
        get { return _target; }
        set { _target = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal DataTypeNode? Source
    {
        get { return _source; }
        set { _source = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal LobStorageOptionsNode? Filter
    {
        get { return _filter; }
        set { _filter = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322511693);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Absent slots are skipped, so a visitor may see anywhere from zero to three children
        // here.
        if( Target != null ) visitor.Visit( Target );
        if( Source != null ) visitor.Visit( Source );
        if( Filter != null ) visitor.Visit( Filter );

        base.AcceptChildren( ref visitor );
    }
}
