/*
 * Statement node for a merge, holding two table references, a condition expression and an owned
 * list of when-clause queries, plus three boolean flags. The flags are plain fields with no link
 * to the children, so the has-matched and has-not-matched flags are not derived from WhenClauses.
 * Setters make this node the parent of incoming nodes. Traversal visits the target, the source,
 * the condition, then each clause, then the base statement's children.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class MergeStatement5 : Parser.Teradata.Ast.Statement
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public MergeStatement5(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Reads _usingSample. The three flags map to _usingSample, _isUsingCorrelation and
    /// _hasSerialize, in declaration order.
    /// </summary>
    internal bool GetHasMatched()
    {
        return _usingSample;
    }

    internal void SetHasMatched(bool value)
    {
        _usingSample = value;
    }

    internal bool GetHasNotMatched()
    {
        return _isUsingCorrelation;
    }

    internal void SetHasNotMatched(bool value)
    {
        _isUsingCorrelation = value;
    }

    internal bool GetHasOutput()
    {
        return _hasSerialize;
    }

    internal void SetHasOutput(bool value)
    {
        _hasSerialize = value;
    }

    #endregion
    #region Properties

    /// <summary>
    /// Target is stored in _columns and Source in _alias. Both have the same type, so swapping them
    /// compiles but reverses which table visitors see first.
    /// </summary>
    [Parser.Base.Child]
    internal TableReferenceNode2 Target
    {
        get
        {
            return _columns;
        }
        set
        {
            this._columns = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal TableReferenceNode2 Source
    {
        get
        {
            return _alias;
        }
        set
        {
            this._alias = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Condition is held in _usingSampleValue.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression Condition
    {
        get
        {
            return _usingSampleValue;
        }
        set
        {
            this._usingSampleValue = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Backed by _columnOptions and created on first read with this statement as owner, so clauses
    /// can be appended without a null check; the read during traversal also creates it.
    /// </summary>
    [Parser.Base.Child]
    internal OwnedList<QueryExpression> WhenClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return _columnOptions ??= new OwnedList<QueryExpression>(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322516788);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
        {
            visitor.Visit(Target);
        }
        if (Source != null)
        {
            visitor.Visit(Source);
        }
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        if (WhenClauses != null)
        {
            foreach (var child in WhenClauses)
            {
                // Null clause entries are skipped; non-null ones are visited in list order.
                if (child != null)
                {
                    visitor.Visit(child);
                }
            }
        }
        // Base statement children are visited last.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private bool _usingSample;

    private bool _isUsingCorrelation;

    private bool _hasSerialize;

    private OwnedList<QueryExpression> _columnOptions;

    private TableReferenceNode2 _columns;

    private TableReferenceNode2 _alias;

    private Parser.Teradata.Ast.Expression _usingSampleValue;

    #endregion
}
