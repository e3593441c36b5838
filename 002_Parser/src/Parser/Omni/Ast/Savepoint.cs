/*
 * Savepoint statement node whose only child is an optional name identifier; the name is linked to
 * this node when initialized and visited before the base class gets the visitor.
 */
namespace Parser.Omni.Ast;

public sealed class Savepoint : Statement
{
    private Identifier? _name;

    public Savepoint( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Identifier? Name
    {
        get => _name;
        init
        {
            _name = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( Savepoint );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Name != null ) visitor.Visit( Name );

        base.AcceptChildren( ref visitor );
    }
}
