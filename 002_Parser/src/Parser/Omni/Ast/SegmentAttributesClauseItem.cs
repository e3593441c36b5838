/*
 * Holds one segment attribute, which may be physical attributes, a tablespace name or a logging
 * clause, alongside a Type value. All three children are optional and independent here, and Type
 * is not checked against which one is set. Each child is linked to this node on initialization and
 * visited in declaration order; Type is never visited.
 */
namespace Parser.Omni.Ast;

public class SegmentAttributesClauseItem : AstNode
{
    private readonly SegmentAttributesClauseItemType _type;

    private PhysicalAttributesClause? _physicalAttributes;
    private Identifier?               _tablespaceName;
    private LoggingClause?            _loggingClause;

    public SegmentAttributesClauseItem( TextRange textRange ) : base( textRange ) { }

    [Child]
    public PhysicalAttributesClause? PhysicalAttributes
    {
        get => _physicalAttributes;
        init
        {
            _physicalAttributes = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public Identifier? TablespaceName
    {
        get => _tablespaceName;
        init
        {
            _tablespaceName = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public LoggingClause? LoggingClause
    {
        get => _loggingClause;
        init
        {
            _loggingClause = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Defaults to the enum's zero value when omitted from the initializer.
    /// </summary>
    public SegmentAttributesClauseItemType Type
    {
        get => _type;
        init => _type = value;
    }

    public override string NodeName => nameof( SegmentAttributesClauseItem );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( PhysicalAttributes != null ) visitor.Visit( PhysicalAttributes );
        if( TablespaceName != null ) visitor.Visit( TablespaceName );
        if( LoggingClause != null ) visitor.Visit( LoggingClause );

        base.AcceptChildren( ref visitor );
    }
}
