/*
 * Searched CASE in statement form, whose branches are SearchedCaseWhenThen nodes. Each branch is
 * linked to this node when the array is set. Branches are visited in array order with null entries
 * skipped, and then BaseCaseStatement receives the visitor.
 */
namespace Parser.Omni.Ast;

public sealed class SearchedCaseStatement : BaseCaseStatement
{
    private SearchedCaseWhenThen[]? _whenThens;

    public SearchedCaseStatement( TextRange textRange ) : base( textRange ) { }

    [Child]
    public SearchedCaseWhenThen[]? WhenThens
    {
        get => _whenThens;
        init
        {
            _whenThens = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    public override string NodeName => nameof( SearchedCaseStatement );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( WhenThens != null )
        {
            foreach( var c in WhenThens )
            {
                if( c != null ) visitor.Visit( c );
            }
        }
        base.AcceptChildren( ref visitor );
    }
}
