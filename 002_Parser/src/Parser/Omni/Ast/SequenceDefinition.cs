/*
 * Describes a sequence definition through a GeneratedType value, an optional generation expression
 * and an array of sequence options. Each child is linked to this node when initialized. Null
 * option entries stay in the array but are skipped by both linking and traversal. A visitor sees
 * the generation expression first, then the options in array order.
 */
namespace Parser.Omni.Ast;

public sealed class SequenceDefinition : AstNode
{
    private readonly GeneratedType _type;

    private Expression?         _generationExpression;
    private SequenceOption[]? _sequenceOptions;

    public SequenceDefinition( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression? GenerationExpression
    {
        get => _generationExpression;
        init
        {
            _generationExpression = value;
            value?.SetParentNode( this );
        }
    }

    [Child]
    public SequenceOption[]? SequenceOptions
    {
        get => _sequenceOptions;
        init
        {
            _sequenceOptions = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    /// <summary>
    /// Stored only and never visited.
    /// </summary>
    public GeneratedType Type
    {
        get => _type;
        init => _type = value;
    }

    public override string NodeName => nameof( SequenceDefinition );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( GenerationExpression != null ) visitor.Visit( GenerationExpression );
        if( SequenceOptions != null )
        {
            foreach( var c in SequenceOptions )
            {
                if( c != null ) visitor.Visit( c );
            }
        }

        base.AcceptChildren( ref visitor );
    }
}
