/*
 * Holds a simple-name target with start and end quoted string literals, all optional and each made
 * a child of this node when assigned a non-null value. Visitors see target, start and end in that
 * order.
 */
using Parser.Base;

internal sealed class RangeNode2 : AstNode
{
    #region Children

    private SimpleName? _target;
    private QuotedStringLiteral? _start;
    private QuotedStringLiteral? _end;

    #endregion

    public RangeNode2( TextRange span )
        : base( span )
    {
    }

    [Child]
    internal SimpleName? Target
    {
        get { return this._target; }
        set { this._target = value; value?.SetParentNode( this ); }
    }

    /// <summary>
    /// Start and End are stored as given; nothing here compares, validates or orders the two
    /// literals.
    /// </summary>
    [Child]
    internal QuotedStringLiteral? Start
    {
        get { return this._start; }
        set { this._start = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal QuotedStringLiteral? End
    {
        get { return this._end; }
        set { this._end = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322553594);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Any missing bound is skipped.
        if( this.Target != null ) visitor.Visit( this.Target );
        if( this.Start != null ) visitor.Visit( this.Start );
        if( this.End != null ) visitor.Visit( this.End );

        base.AcceptChildren( ref visitor );
    }
}
