/*
 * Holds an optional left and right SQL expression and visits left before right, then the base
 * children.
 */
using Parser.Base;

internal sealed class ConditionPairNode : AstNode
{
    #region Children

    private SqlExpression? _left;
    private SqlExpression? _right;

    #endregion

    public ConditionPairNode( TextRange span )
        : base( span )
    {
    }

    [Child]
    internal SqlExpression? Left
    {
        // A non-null value is made a child of this node; the two sides are independent, so either
        // may be set without the other.
        get { return this._left; }
        set { this._left = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal SqlExpression? Right
    {
        get { return this._right; }
        set { this._right = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322557151);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Left != null ) visitor.Visit( this.Left );
        if( this.Right != null ) visitor.Visit( this.Right );

        base.AcceptChildren( ref visitor );
    }
}
