/*
 * Pairs a procedure option kind, kept as plain state, with an optional ExecuteAsClause child, the
 * only thing visitors see besides the base children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ProcedureOptionNode : AstNode
{
    #region Fields

    /// <summary>
    /// Set through SetProcedureOption and left at the enum default otherwise; it is not checked
    /// against Options.
    /// </summary>
    private ProcedureOptionType _optionType;

    #endregion

    #region Children

    private ExecuteAsClause? _options;

    public ProcedureOptionNode( TextRange span )
        : base( span )
    {
    }

    #endregion

    internal ProcedureOptionType GetProcedureOption()
    {
        return this._optionType;
    }

    internal void SetProcedureOption( ProcedureOptionType value )
    {
        this._optionType = value;
    }

    [Child]
    internal ExecuteAsClause? Options
    {
        get { return this._options; }
        set { this._options = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322563418);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Options != null ) visitor.Visit( this.Options );

        base.AcceptChildren( ref visitor );
    }
}
