/*
 * One WHEN/THEN branch of a searched CASE statement: a condition expression and the statements it
 * guards. Both are linked to this node on initialization, and a visitor sees the condition before
 * any statement.
 */
namespace Parser.Omni.Ast;

public sealed class SearchedCaseWhenThen : AstNode
{
    private Expression? _condition;
    private Statement[]? _statements;

    public SearchedCaseWhenThen( TextRange textRange ) : base( textRange ) { }

    [Child]
    public Expression? Condition
    {
        get => _condition;
        init
        {
            _condition = value;
            value?.SetParentNode( this );
        }
    }

    /// <summary>
    /// Kept in the order given by the initializer; null entries are tolerated but are neither
    /// linked nor visited.
    /// </summary>
    [Child]
    public Statement[]? Statements
    {
        get => _statements;
        init
        {
            _statements = value;
            if( value != null )
            {
                foreach( var i in value ) i?.SetParentNode( this );
            }
        }
    }

    public override string NodeName => nameof( SearchedCaseWhenThen );

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Condition != null ) visitor.Visit( Condition );
        if( Statements != null )
        {
            foreach( var c in Statements )
            {
                if( c != null ) visitor.Visit( c );
            }
        }
        base.AcceptChildren( ref visitor );
    }
}
