/*
 * Pairs a function option kind, kept as plain state, with an optional ExecuteAsClause child, and
 * gives visitors only that clause.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class FunctionOptionsNode : AstNode
{
    #region Fields

    /// <summary>
    /// Stays at the enum default until SetOption is called; nothing here ties it to whether Options
    /// is set.
    /// </summary>
    private FunctionOptionType _optionType;

    #endregion

    #region Children

    private ExecuteAsClause? _options;

    public FunctionOptionsNode( TextRange span )
        : base( span )
    {
    }

    #endregion

    internal FunctionOptionType GetOption()
    {
        return this._optionType;
    }

    internal void SetOption( FunctionOptionType value )
    {
        this._optionType = value;
    }

    [Child]
    internal ExecuteAsClause? Options
    {
        get { return this._options; }
        set { this._options = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322558268);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Options != null ) visitor.Visit( this.Options );

        base.AcceptChildren( ref visitor );
    }
}
