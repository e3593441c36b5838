/*
 * Clause node made of a fully qualified table name and a lazily created, owned list of content
 * nodes that serve as its columns. The table setter makes this clause the parent of the node it
 * receives, and the list owns its entries. Traversal visits the table first, then each non-null
 * column in list order, then the base node's children.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class ColumnListClause : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public ColumnListClause(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Properties

    [Parser.Base.Child]
    internal FullyQualifiedNameNode Table
    {
        get
        {
            return _base;
        }
        set
        {
            this._base = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Backed by _tableOptions. The first read creates an empty list owned by this clause, so the
    /// property never returns null.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ContentNode> Columns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return _tableOptions ??= new Parser.Base.OwnedList<ContentNode>(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322557734);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
        {
            visitor.Visit(Table);
        }
        if (Columns != null)
        {
            foreach (var child in Columns)
            {
                // Null slots in the list are skipped without ending the walk.
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private Parser.Base.OwnedList<ContentNode> _tableOptions;

    private FullyQualifiedNameNode _base;

    #endregion
}
