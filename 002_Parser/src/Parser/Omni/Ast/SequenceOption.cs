/*
 * One sequence option as a SequenceOptionType plus an optional value expression. Only the value,
 * when present, is linked to this node and visited; when Value is null nothing is visited here.
 */
namespace Parser.Omni.Ast;

public sealed class SequenceOption : AstNode
{
    private readonly SequenceOptionType _type;

    private Expression? _value;

    public SequenceOption( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression? Value
    {
        get => _value;
        init
        {
            _value = value;
            value?.SetParentNode( this );
        }
    }

    public SequenceOptionType Type
    {
        get => _type;
        init => _type = value;
    }

    public override string NodeName => nameof( SequenceOption );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Value != null ) visitor.Visit( Value );

        base.AcceptChildren( ref visitor );
    }
}
