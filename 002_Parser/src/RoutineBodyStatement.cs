/*
 * Statement node that holds a single identifier child, Body, stored in _label. Assigning it makes
 * this statement the identifier's parent. Traversal visits that child before handing control to
 * the base statement's own traversal, and the node name is fetched from the shared string resolver
 * by a fixed key.
 */
#pragma warning disable CS1591

using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class RoutineBodyStatement : Parser.Teradata.Ast.Statement
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public RoutineBodyStatement(TextRange range) : base(range)
    {
    }

    #endregion

    #region Properties

    [Child]
    internal IdentifierNode Body
    {
        get
        {
            return _label;
        }
        set
        {
            this._label = value;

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
            return StringResolver.GetString(-322516515);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null Body is skipped, so visitors never receive null from this node; the base
        // statement's children are visited after it.
        if (Body != null)
        {
            visitor.Visit(Body);
        }
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private IdentifierNode _label;

    #endregion
}
