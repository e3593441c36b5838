/*
 * A statement node that owns an ordered list of fully qualified name nodes and hands each non-null
 * one to a visitor before the base statement's own children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;
using System.Runtime.CompilerServices;

internal sealed class StatementBlock : Statement
{
    #region Children

    private OwnedList<FullyQualifiedNameNode> _lines;

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Lines
    {
        // Made lazily with this node as owner, so the getter never yields null; the first read,
        // including one during a visit, allocates the list.
        [MethodImpl( MethodImplOptions.AggressiveInlining )]
        get => _lines ??= new OwnedList<FullyQualifiedNameNode>( this );
    }

    #endregion

    public StatementBlock( TextRange span )
        : base( span )
    {
    }

    public override string NodeName => StringResolver.GetString(-322559672);

    public override void AcceptChildren<TVisitor>( ref TVisitor visitor )
    {
        if( Lines != null ) foreach( var child in Lines ) if( child != null ) visitor.Visit( child );

        base.AcceptChildren( ref visitor );
    }
}
