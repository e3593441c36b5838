/*
 * Represents one select-list entry, itself an Expression, wrapping an optional inner expression,
 * alias, variable identifier and OVER clause. Type is required, so an initializer that omits it
 * does not compile, while OperatorType is optional and defaults to the enum's zero value. Children
 * are linked to this node when set and visited as expression, alias, variable, then over; Type and
 * OperatorType are never visited.
 */
namespace Parser.Omni.Ast;

public sealed class SelectListItem : Expression
{
    private readonly ColumnExpressionType       _type;
    private readonly AssignmentOperatorType _operatorType;

    private Expression? _expression;
    private Alias?      _alias;
    private Identifier? _variable;
    private OverClause? _over;

    public SelectListItem( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression? Expression
    {
        get => _expression;
        init
        {
            _expression = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Alias? Alias
    {
        get => _alias;
        init
        {
            _alias = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Identifier? Variable
    {
        get => _variable;
        init
        {
            _variable = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public OverClause? Over
    {
        get => _over;
        init
        {
            _over = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// The required modifier makes every construction site state which kind of column expression
    /// this is.
    /// </summary>
    public required ColumnExpressionType Type
    {
        get => _type;
        init => _type = value;
    }

    public AssignmentOperatorType OperatorType
    {
        get => _operatorType;
        init => _operatorType = value;
    }

    public override string NodeName => nameof( SelectListItem );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Expression != null ) visitor.Visit( Expression );
        if( Alias != null ) visitor.Visit( Alias );
        if( Variable != null ) visitor.Visit( Variable );
        if( Over != null ) visitor.Visit( Over );

        base.AcceptChildren( ref visitor );
    }
}
