/*
 * Carries two quantifier flags, distinct and all, with three optional children: an identifier
 * node, a DataTypeNode2 and a qualified name expression. The flags are plain state with get/set
 * pairs. Only the children reach visitors, in Constraint, Alias, Identifier order.
 */
using Parser.Base;

internal sealed class QuantifiedSourceNode : AstNode
{
    #region Fields

    /// <summary>
    /// Both flags default to false and are stored separately, so the node itself allows both to be
    /// true at once.
    /// </summary>
    private bool _distinct;
    private bool _all;

    #endregion

    #region Children

    private IdentifierNode? _constraint;
    private DataTypeNode2? _alias;
    private QualifiedNameExpression? _identifier;

    internal bool IsDistinct()
    {
        return this._distinct;
    }

    internal void SetDistinct( bool value )
    {
        this._distinct = value;
    }

    internal bool IsAll()
    {
        return this._all;
    }

    internal void SetAll( bool value )
    {
        this._all = value;
    }

    [Child]
    internal IdentifierNode? Constraint
    {
        get { return this._constraint; }
        set { this._constraint = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal DataTypeNode2? Alias
    {
        get { return this._alias; }
        set { this._alias = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal QualifiedNameExpression? Identifier
    {
        get { return this._identifier; }
        set { this._identifier = value; value?.SetParentNode( this ); }
    }

    #endregion

    public QuantifiedSourceNode( TextRange span )
        : base( span )
    {
    }

    public override string NodeName => StringResolver.GetString(-322622557);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Missing children are skipped, and the base class visits its own children afterwards.
        if( this.Constraint != null ) visitor.Visit( this.Constraint );
        if( this.Alias != null ) visitor.Visit( this.Alias );
        if( this.Identifier != null ) visitor.Visit( this.Identifier );

        base.AcceptChildren( ref visitor );
    }
}
