/*
 * Holds a three-state flag, an optional qualified name expression and an owned list of identifier
 * arguments. The flag is plain state outside the visited children; visitors see the expression and
 * then the arguments.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class NullableOptionNode : AstNode
{
    #region Fields

    /// <summary>
    /// Null when never set; true or false appear only after SetNullableFlag, which can also put it
    /// back to null.
    /// </summary>
    private bool? _flag;

    #endregion

    #region Children

    private OwnedList<IdentifierNode> _arguments;
    private QualifiedNameExpression? _expression;

    internal bool? GetNullableFlag()
    {
        return this._flag;
    }

    internal void SetNullableFlag( bool? value )
    {
        this._flag = value;
    }

    [Child]
    internal QualifiedNameExpression? Expression
    {
        get { return this._expression; }
        set { this._expression = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal OwnedList<IdentifierNode> Arguments
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => this._arguments ??= new OwnedList<IdentifierNode>( this );
    }

    #endregion

    public NullableOptionNode( TextRange span )
        : base( span )
    {
    }

    public override string NodeName => StringResolver.GetString(-322515773);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Expression != null ) visitor.Visit( this.Expression );
        if( this.Arguments != null ) foreach( var child in this.Arguments ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
