/*
 * Top-level SELECT statement made of an optional subquery body, an optional option clause and an
 * optional for-update clause, visited in that order.
 */
namespace Parser.Omni.Ast;

public sealed class Select : Statement
{
    private          Subquery? _subquery;
    private          OptionClause?   _option;
    private          ForUpdateClause? _forUpdate;

    public Select( TextRange textRange ) : base( textRange ) { }

    /// <summary>
    /// Unlike the other children, Subquery has a set accessor, so it can be replaced after
    /// construction; each assignment links the new value to this node.
    /// </summary>
    [Child]
    public Subquery? Subquery
    {
        get => _subquery;
        set
        {
            _subquery = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public OptionClause? Option
    {
        get => _option;
        init
        {
            _option = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public ForUpdateClause? ForUpdate
    {
        get => _forUpdate;
        init
        {
            _forUpdate = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( Select );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Subquery != null ) visitor.Visit( Subquery );
        if( Option != null ) visitor.Visit( Option );
        if( ForUpdate != null ) visitor.Visit( ForUpdate );

        base.AcceptChildren( ref visitor );
    }
}
