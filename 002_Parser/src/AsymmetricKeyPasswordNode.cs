/*
 * Records which password option kind was parsed, together with up to two quoted string literals, a
 * primary and a secondary. The option kind is plain data read and written through its get/set
 * pair, not a child, so visitors see only the two literals.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AsymmetricKeyPasswordNode : AstNode
{
    #region Fields

    /// <summary>
    /// Holds the enum's default value until SetPasswordOptionType is called; the node never derives
    /// it from the literals.
    /// </summary>
    private AlterAsymmetricKeyPasswordOptionType _optionType;

    #endregion

    #region Children

    private QuotedStringLiteral? _primary;
    private QuotedStringLiteral? _secondary;

    public AsymmetricKeyPasswordNode( TextRange span )
        : base( span )
    {
    }

    #endregion

    internal AlterAsymmetricKeyPasswordOptionType GetPasswordOptionType()
    {
        return this._optionType;
    }

    internal void SetPasswordOptionType( AlterAsymmetricKeyPasswordOptionType value )
    {
        this._optionType = value;
    }

    [Child]
    internal QuotedStringLiteral? Primary
    {
        get { return this._primary; }
        set { this._primary = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal QuotedStringLiteral? Secondary
    {
        get { return this._secondary; }
        set { this._secondary = value; value?.SetParentNode( this ); }
    }

    public override string NodeName => StringResolver.GetString(-322550724);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        // Primary is visited before Secondary; either may be absent and is then skipped.
        if( this.Primary != null ) visitor.Visit( this.Primary );
        if( this.Secondary != null ) visitor.Visit( this.Secondary );

        base.AcceptChildren( ref visitor );
    }
}
