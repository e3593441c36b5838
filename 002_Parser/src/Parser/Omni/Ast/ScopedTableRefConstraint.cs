/*
 * Pairs a column or attribute identifier with an optional scope name. Both child nodes are linked
 * to this node on initialization and visited identifier first, then scope.
 */
namespace Parser.Omni.Ast;

public sealed class ScopedTableRefConstraint : AstNode
{
    private Identifier? _columnOrAttribute;
    private FullName?   _scope;

    public ScopedTableRefConstraint( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Identifier? ColumnOrAttribute
    {
        get => _columnOrAttribute;
        init
        {
            _columnOrAttribute = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Held as a FullName node, unlike the identifier above, and visited second.
    /// </summary>
    [Child]
    public FullName? Scope
    {
        get => _scope;
        init
        {
            _scope = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( ScopedTableRefConstraint );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( ColumnOrAttribute != null ) visitor.Visit( ColumnOrAttribute );
        if( Scope != null ) visitor.Visit( Scope );

        base.AcceptChildren( ref visitor );
    }
}
