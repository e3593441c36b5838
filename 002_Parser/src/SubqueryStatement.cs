/*
 * Typed node wrapping a single query-options child, Subquery, which is held in _databaseName.
 * Setting it makes this node the parent. Traversal visits it when it is non-null and then defers
 * to the typed base node's children. The node name is resolved from a fixed key through the shared
 * string resolver.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class SubqueryStatement : TypedNodeBase
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public SubqueryStatement(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Properties


    [Child]
    internal QueryOptionsNode Subquery
    {
        get
        {
            return _databaseName;
        }
        set
        {
            this._databaseName = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322542706);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Subquery != null)
        {
            visitor.Visit(Subquery);
        }
        // Base children come after Subquery, so anything the base contributes is seen after it.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private QueryOptionsNode _databaseName;

    #endregion
}
