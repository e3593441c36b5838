/*
 * Clause node holding a boolean flag, read and written through a Get/Set pair, and one optional
 * expression child. The setter makes this clause the expression's parent. Traversal visits the
 * expression, if there is one, before the base node's children; the flag is never visited.
 */
#pragma warning disable CS1591

using Parser.Base;
using Parser.Base.Interfaces;
using Parser.TSQL;
using Parser.TSQL.Base;

internal sealed class NotForReplicationClause : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public NotForReplicationClause(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Reads _hasOutput. The flag and the Option child are independent, so either can be set
    /// without the other.
    /// </summary>
    internal bool GetIsNotForReplication()
    {
        return _hasOutput;
    }

    internal void SetIsNotForReplication(bool value)
    {
        _hasOutput = value;
    }

    #endregion
    #region Properties

    [Parser.Base.Child]
    internal SqlExpression Option
    {
        get
        {
            return _output;
        }
        set
        {
            this._output = value;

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
            return StringResolver.GetString(-322556650);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null Option is skipped, and the base node's children follow.
        if (Option != null)
        {
            visitor.Visit(Option);
        }
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private bool _hasOutput;

    private SqlExpression _output;

    #endregion
}
