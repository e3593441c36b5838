/*
 * Stores one backup log option kind as plain state, with an optional simple-name value child; only
 * the value is visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class BackupLogOptionNode : AstNode
{
    #region Fields

    /// <summary>
    /// Read and written only through GetOption and SetOption, and holds the enum default until set.
    /// </summary>
    private BackupLogSpecificOptionType _optionType;

    #endregion

    #region Children

    private SimpleName? _value;

    public BackupLogOptionNode( TextRange span )
        : base( span )
    {
    }

    #endregion

    internal BackupLogSpecificOptionType GetOption()
    {
        return this._optionType;
    }

    internal void SetOption( BackupLogSpecificOptionType value )
    {
        this._optionType = value;
    }

    [Child]
    internal SimpleName? Value
    {
        get { return this._value; }
        // Only a non-null value is made a child of this node.
        set { this._value = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322551979);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Value != null ) visitor.Visit( this.Value );

        base.AcceptChildren( ref visitor );
    }
}
