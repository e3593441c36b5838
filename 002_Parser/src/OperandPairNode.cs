/*
 * Holds an optional left qualified name and an optional right wrapped node, making each a child
 * when set. It visits left, then right, then the base children.
 */
using Parser.Base;

internal sealed class OperandPairNode : AstNode
{
    #region Children

    private QualifiedName2? _left;
    private WrappedNode? _right;

    #endregion

    public OperandPairNode( TextRange span )
        : base( span )
    {
    }

    [Child]
    internal QualifiedName2? Left
    {
        get { return this._left; }
        set { this._left = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal WrappedNode? Right
    {
        get { return this._right; }
        set { this._right = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322511519);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Either side may be missing; a missing side is skipped rather than passed to the visitor
        // as null.
        if( this.Left != null ) visitor.Visit( this.Left );
        if( this.Right != null ) visitor.Visit( this.Right );

        base.AcceptChildren( ref visitor );
    }
}
