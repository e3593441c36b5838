/*
 * A table constraint node that records its constraint type, an optional fully qualified name child
 * called Expression and an owned list of constraint entries. It answers the ITableConstraint
 * foreign-key query from the stored type. The class is not sealed, so derived nodes inherit the
 * visit order: expression, then entries, then base children.
 */
using Parser.Base;
using Parser.Base.Interfaces.Ast;
using Parser.TSQL.Base;
using System.Runtime.CompilerServices;

internal class TableConstraintNode : AstNode, ITableConstraint
{
    #region Fields

    private TableConstraintType _constraintType;

    #endregion

    #region Children

    private OwnedList<ConstraintEntry> _columns;
    private FullyQualifiedNameNode? _expression;

    public TableConstraintNode( TextRange span )
        : base( span )
    {
    }

    internal TableConstraintType GetConstraintType()
    {
        return this._constraintType;
    }

    internal void SetConstraintType( TableConstraintType value )
    {
        this._constraintType = value;
    }

    [Child]
    internal FullyQualifiedNameNode? Expression
    {
        get { return this._expression; }
        set { this._expression = value; value?.SetParentNode( this ); }
    }

    [Child]
    internal OwnedList<ConstraintEntry> Columns
    {
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => this._columns ??= new OwnedList<ConstraintEntry>( this );
    }

    #endregion

    public bool IsForeignKey()
    {
        // Decided purely from the stored type; the entries and expression are not inspected.
        return this.GetConstraintType() == TableConstraintType.ForeignKey;
    }

    public override string NodeName => StringResolver.GetString(-322506766);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( this.Expression != null ) visitor.Visit( this.Expression );
        // Entries are visited after the expression, and null entries are skipped.
        if( this.Columns != null ) foreach( var child in this.Columns ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
