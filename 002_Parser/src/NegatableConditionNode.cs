/*
 * An SQL expression that holds a left operand, an operator child of query expression type and a
 * list of further operands, plus a negation flag kept outside the visited children. Visitors get
 * left, then operator, then the operands in list order.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class NegatableConditionNode : SqlExpression
{
    #region Fields

    /// <summary>
    /// False until SetNegated is called; it is not a child, so a visitor only learns of it by
    /// calling IsNegated on this node.
    /// </summary>
    private bool _negated;

    #endregion

    #region Children

    private OwnedList<SqlExpression> _operands;
    private SqlExpression? _left;
    private QueryExpressionNode? _operator;

    public NegatableConditionNode( TextRange span )
        : base( span )
    {
    }

    internal bool IsNegated()
    {
        return this._negated;
    }

    internal void SetNegated( bool value )
    {
        this._negated = value;
    }

    [Child]
    internal SqlExpression? Left
    {
        get { return this._left; }
        set { this._left = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal QueryExpressionNode? Operator
    {
        get { return this._operator; }
        set { this._operator = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal OwnedList<SqlExpression> Operands
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => this._operands ??= new OwnedList<SqlExpression>( this );
    }

    #endregion

    public override string NodeName => StringResolver.GetString(-322513322);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Left != null ) visitor.Visit( this.Left );
        if( this.Operator != null ) visitor.Visit( this.Operator );
        // Null entries in the operand list are skipped rather than passed to the visitor.
        if( this.Operands != null ) foreach( var child in this.Operands ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
