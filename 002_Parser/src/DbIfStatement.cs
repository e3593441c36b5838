/*
 * Models an IF statement: a condition, the statements of the THEN branch, a list of else-if blocks
 * and the ELSE statements. It can turn itself into the dialect-neutral IfStatement. Conversion
 * walks each branch, converts every statement and keeps only those that produce a result. Each
 * else-if block becomes an ElseIfClause with its own span. Visitors get the condition, then the
 * THEN, else-if and ELSE children in that order.
 */
using Parser.Base;
using Parser.Db2.Ast;
using System.Linq;
using System.Runtime.CompilerServices;
using OmniAst = Parser.Omni.Ast;

internal sealed class DbIfStatement : Statement
{
    #region Children

    private OwnedList<Statement> _then;
    private OwnedList<ConditionalBlock2> _elseIfs;
    private OwnedList<Statement> _else;
    private Expression? _condition;

    public DbIfStatement( TextRange span )
        : base( span )
    {
    }

    internal OmniAst.IfStatement ToOmniIfStatement()
    {
        // Statements whose conversion yields null are dropped rather than kept as gaps. For
        // example, a THEN branch of three statements where one has no neutral form becomes an
        // array of two. The else-if statements and ELSE statements go through the same filter, but
        // the else-if list itself is mapped one to one. Reading the three lists here creates any
        // that were never touched.
        return new OmniAst.IfStatement( TextRange )
        {
            Condition = this.Condition.AsOmniExpression(),
            Statements = this.Statements
                .Select( a => a.AsOmniStatement() )
                .Where( a => a is not null )
                .ToArray(),
            ElseIfClauses = this.ElseIfClauses.Select( a => new OmniAst.ElseIfClause( a.TextRange )
            {
                Condition = a.Condition.AsOmniExpression(),
                Statements = a.Statements
                    .Select( b => b.AsOmniStatement() )
                    .Where( b => b is not null )
                    .ToArray()
            } )
            .ToArray(),
            ElseStatements = this.ElseStatements
                .Select( a => a.AsOmniStatement() )
                .Where( a => a is not null )
                .ToArray()
        };
    }

    [Child]
    internal Expression? Condition
    {
        get { return this._condition; }
        set { this._condition = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal OwnedList<Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._then ??= new OwnedList<Statement>( this );
    }

    [Child]
    internal OwnedList<ConditionalBlock2> ElseIfClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._elseIfs ??= new OwnedList<ConditionalBlock2>( this );
    }

    [Child]
    internal OwnedList<Statement> ElseStatements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._else ??= new OwnedList<Statement>( this );
    }

    #endregion

    public override string NodeName => StringResolver.GetString(-322513403);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Condition != null ) visitor.Visit( this.Condition );
        if( this.Statements != null ) foreach( var child in this.Statements ) if( child != null ) visitor.Visit( child );
        if( this.ElseIfClauses != null ) foreach( var child in this.ElseIfClauses ) if( child != null ) visitor.Visit( child );
        if( this.ElseStatements != null ) foreach( var child in this.ElseStatements ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
