/*
 * Models a merge statement with an optional simple-name target and source, a join child of pair
 * type, a quoted string action and an owned list of clause nodes. Visitors receive target, source,
 * join and action before the clauses, then the base statement's children. A visitor that must see
 * the source before the clauses can rely on this order.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

internal sealed class MergeStatement : Statement
{
    #region Children

    private OwnedList<SingleExpressionNode2> _clauses;
    private SimpleName? _target;
    private SimpleName? _source;
    private ExpressionPairNode3? _join;
    private QuotedStringLiteral? _action;

    #endregion

    public MergeStatement( TextRange span )
        : base( span )
    {
    }

    [Child]
    internal SimpleName? Target
    {
        get { return this._target; }
        set { this._target = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal SimpleName? Source
    {
        get { return this._source; }
        set { this._source = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal ExpressionPairNode3? Join
    {
        get { return this._join; }
        set { this._join = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal QuotedStringLiteral? Action
    {
        get { return this._action; }
        set { this._action = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal OwnedList<SingleExpressionNode2> Clauses
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => this._clauses ??= new OwnedList<SingleExpressionNode2>( this );
    }

    public override string NodeName => StringResolver.GetString(-322555576);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Each single child is visited only when set. The clause list is created on first read
        // here if it was never touched, and its null entries are skipped.
        if( this.Target != null ) visitor.Visit( this.Target );
        if( this.Source != null ) visitor.Visit( this.Source );
        if( this.Join != null ) visitor.Visit( this.Join );
        if( this.Action != null ) visitor.Visit( this.Action );
        if( this.Clauses != null ) foreach( var child in this.Clauses ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
