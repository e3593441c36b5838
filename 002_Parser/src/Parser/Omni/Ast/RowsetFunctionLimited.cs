/*
 * Holds one rowset function call as up to three optional children (OpenQuery, OpenRowset and
 * OpenDataSource) plus a Type value that is stored but never visited. Nothing here ties Type to
 * which child is set, or limits how many are set. Each child given in the initializer is linked to
 * this node, and visitors see whichever are non-null in declaration order before the base class
 * gets the visitor.
 */
namespace Parser.Omni.Ast;

public sealed class RowsetFunctionLimited : AstNode
{
    private readonly RowsetFunctionLimitedType _type;

    private OpenQuery?      _openQuery;
    private OpenRowset?     _openRowset;
    private OpenDataSource? _openDataSource;

    public RowsetFunctionLimited( TextRange range ) : base( range ) { }

    [Child]
    public OpenQuery? OpenQuery
    {
        get => _openQuery;
        init
        {
            _openQuery = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public OpenRowset? OpenRowset
    {
        get => _openRowset;
        init
        {
            _openRowset = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public OpenDataSource? OpenDataSource
    {
        get => _openDataSource;
        init
        {
            _openDataSource = value;
            value?.SetParentNode( this );
        }
    }

    public RowsetFunctionLimitedType Type
    {
        get => _type;
        init => _type = value;
    }

    public override string NodeName => nameof( RowsetFunctionLimited );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( OpenQuery != null ) visitor.Visit( OpenQuery );
        if( OpenRowset != null ) visitor.Visit( OpenRowset );
        if( OpenDataSource != null ) visitor.Visit( OpenDataSource );

        base.AcceptChildren( ref visitor );
    }
}
