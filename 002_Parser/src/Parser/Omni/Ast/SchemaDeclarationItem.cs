/*
 * Describes one schema declaration entry with four optional children: a name, a data type
 * definition, a pattern expression and a collation identifier. Each is linked to this node as it
 * is initialized. AcceptChildren visits them in that same order, skipping any left null, before
 * passing the visitor to the base class.
 */
namespace Parser.Omni.Ast;

public sealed class SchemaDeclarationItem : AstNode
{
    private Identifier?         _name;
    private DataTypeDefinition? _type;
    private Expression?         _pattern;
    private Identifier?         _collation;

    public SchemaDeclarationItem( TextRange textRange ) : base( textRange ) { }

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

    [Child]
    public DataTypeDefinition? Type
    {
        get => _type;
        init
        {
            _type = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Expression? Pattern
    {
        get => _pattern;
        init
        {
            _pattern = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Identifier? Collation
    {
        get => _collation;
        init
        {
            _collation = value;
            value?.SetParentNode( this );
        }
    }

    public override string NodeName => nameof( SchemaDeclarationItem );

    /// <summary>
    /// A visitor that depends on order always sees Name first and Collation last, whichever of the
    /// four are present.
    /// </summary>
    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Name != null ) visitor.Visit( Name );
        if( Type != null ) visitor.Visit( Type );
        if( Pattern != null ) visitor.Visit( Pattern );
        if( Collation != null ) visitor.Visit( Collation );

        base.AcceptChildren( ref visitor );
    }
}
