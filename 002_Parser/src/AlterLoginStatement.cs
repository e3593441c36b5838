/*
 * Represents a login alteration: a login type plus optional login name, new name and new password
 * children, and an owned list of option nodes. The type is plain state kept apart from the
 * children. Visitors walk only the three names, in that order, then the options and the base
 * statement's children.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

internal sealed class AlterLoginStatement : Statement
{
    #region Fields

    /// <summary>
    /// Not part of the visited tree; callers use GetLoginType and SetLoginType, and it stays at the
    /// enum default if never set.
    /// </summary>
    private AlterLoginType _loginType;

    #endregion

    #region Children

    private OwnedList<AlterLoginStatement2> _options;
    private SimpleName? _loginName;
    private SimpleName? _newName;
    private SimpleName? _newPassword;

    #endregion

    public AlterLoginStatement( TextRange span )
        : base( span )
    {
    }

    internal AlterLoginType GetLoginType()
    {
        return this._loginType;
    }

    internal void SetLoginType( AlterLoginType value )
    {
        this._loginType = value;
    }

    [Child]
    internal SimpleName? LoginName
    {
        get { return this._loginName; }
        set { this._loginName = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal SimpleName? NewName
    {
        get { return this._newName; }
        set { this._newName = value; value?.SetParentNode( this ); }
    }

    /// <summary>
    /// Held as a simple name like the other two, and made a child of this node only when assigned a
    /// non-null value.
    /// </summary>
    [Child]
    internal SimpleName? NewPassword
    {
        get { return this._newPassword; }
        set { this._newPassword = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal OwnedList<AlterLoginStatement2> Options
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => this._options ??= new OwnedList<AlterLoginStatement2>( this );
    }

    public override string NodeName => StringResolver.GetString(-322553774);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.LoginName != null ) visitor.Visit( this.LoginName );
        if( this.NewName != null ) visitor.Visit( this.NewName );
        if( this.NewPassword != null ) visitor.Visit( this.NewPassword );
        if( this.Options != null ) foreach( var child in this.Options ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
