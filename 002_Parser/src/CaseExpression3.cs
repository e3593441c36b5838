/*
 * Node with four boolean flags and six optional children: three expressions, two identifiers and a
 * string literal. The flags are plain fields set through Get/Set pairs and are not checked against
 * which children exist; for example, GetHasElse may be true while ElseResult is null. Setters make
 * this node the parent of incoming nodes, and traversal visits the children in declaration order
 * before the base node's children.
 */
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class CaseExpression3 : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public CaseExpression3(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Reads _hasColumnInStartOfDetail. The four flags are backed by fields whose names differ from
    /// the accessors: searched, simple, negated and has-else map to the four fields in declaration
    /// order.
    /// </summary>
    internal bool GetIsSearched()
    {
        return _hasColumnInStartOfDetail;
    }

    internal void SetIsSearched(bool value)
    {
        _hasColumnInStartOfDetail = value;
    }

    /// <summary>
    /// Not tied to GetIsSearched; both flags may be set at once, because nothing here makes them
    /// exclusive.
    /// </summary>
    internal bool GetIsSimple()
    {
        return _hasColumnInAfterColumnList;
    }

    internal void SetIsSimple(bool value)
    {
        _hasColumnInAfterColumnList = value;
    }

    internal bool GetIsNegated()
    {
        return _hasEvery;
    }

    internal void SetIsNegated(bool value)
    {
        _hasEvery = value;
    }

    internal bool GetHasElse()
    {
        return _hasColumnInAfterEvery;
    }

    internal void SetHasElse(bool value)
    {
        _hasColumnInAfterEvery = value;
    }

    #endregion
    #region Properties

    /// <summary>
    /// Operand, Result and ElseResult share one expression type and are kept in _columns,
    /// _valueList and _algorithm. Assigning to the wrong property still compiles, so match each
    /// property to the clause it stands for.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression Operand
    {
        get
        {
            return _columns;
        }
        // Only the new node gets this node as parent, and null empties the slot; the other setters
        // behave the same way.
        set
        {
            this._columns = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Subject and Condition are identifiers stored in _columnKeyword and _everyKeyword.
    /// </summary>
    [Parser.Base.Child]
    internal IdentifierNode Subject
    {
        get
        {
            return _columnKeyword;
        }
        set
        {
            this._columnKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal IdentifierNode Condition
    {
        get
        {
            return _everyKeyword;
        }
        set
        {
            this._everyKeyword = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression Result
    {
        get
        {
            return _valueList;
        }
        set
        {
            this._valueList = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// ResultType is a string literal held in _generationFunction.
    /// </summary>
    [Parser.Base.Child]
    internal StringLiteral2 ResultType
    {
        get
        {
            return _generationFunction;
        }
        set
        {
            this._generationFunction = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Expression ElseResult
    {
        get
        {
            return _algorithm;
        }
        set
        {
            this._algorithm = value;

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
            return StringResolver.GetString(-322620151);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Order is Operand, Subject, Condition, Result, ResultType, ElseResult, each visited only
        // when non-null; the flags are never visited.
        if (Operand != null)
        {
            visitor.Visit(Operand);
        }
        if (Subject != null)
        {
            visitor.Visit(Subject);
        }
        if (Condition != null)
        {
            visitor.Visit(Condition);
        }
        if (Result != null)
        {
            visitor.Visit(Result);
        }
        if (ResultType != null)
        {
            visitor.Visit(ResultType);
        }
        if (ElseResult != null)
        {
            visitor.Visit(ElseResult);
        }
        // The base node's children are visited after all six.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private bool _hasColumnInStartOfDetail;

    private bool _hasColumnInAfterColumnList;

    private bool _hasEvery;

    private bool _hasColumnInAfterEvery;

    private Parser.Teradata.Ast.Expression _columns;

    private IdentifierNode _columnKeyword;

    private IdentifierNode _everyKeyword;

    private Parser.Teradata.Ast.Expression _valueList;

    private StringLiteral2 _generationFunction;

    private Parser.Teradata.Ast.Expression _algorithm;

    #endregion
}
