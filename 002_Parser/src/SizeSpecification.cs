/*
 * Node holding up to five optional expression children, plus two flags and three optional size
 * units. The flags and units are plain fields read and written through Get/Set pairs. Each unit is
 * nullable, so an unset unit is distinct from every unit value. Expression setters make this node
 * the parent of what they receive, and traversal visits the five expressions in order, skipping
 * nulls, before the base node's children.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Immutable;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class SizeSpecification : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public SizeSpecification(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    /// <summary>
    /// Reads _isExponent. The field name does not match the accessor, so trace the pair before
    /// changing it.
    /// </summary>
    internal bool GetIsMaxSize()
    {
        return _isExponent;
    }

    internal void SetIsMaxSize(bool value)
    {
        _isExponent = value;
    }

    /// <summary>
    /// Reads _isEachInterval, which is independent of every other field here.
    /// </summary>
    internal bool GetIsNullable()
    {
        return _isEachInterval;
    }

    internal void SetIsNullable(bool value)
    {
        _isEachInterval = value;
    }

    /// <summary>
    /// The start, end and step units are stored in _fromUnit, _toUnit and _intervalUnit. Each stays
    /// null until set, and no method checks that a unit comes with its matching expression.
    /// </summary>
    internal System.Nullable<Parser.TSQL.Base.SizeUnit> GetStartUnit()
    {
        return _fromUnit;
    }

    internal void SetStartUnit(System.Nullable<Parser.TSQL.Base.SizeUnit> value)
    {
        _fromUnit = value;
    }

    internal System.Nullable<Parser.TSQL.Base.SizeUnit> GetEndUnit()
    {
        return _toUnit;
    }

    internal void SetEndUnit(System.Nullable<Parser.TSQL.Base.SizeUnit> value)
    {
        _toUnit = value;
    }

    internal System.Nullable<Parser.TSQL.Base.SizeUnit> GetStepUnit()
    {
        return _intervalUnit;
    }

    internal void SetStepUnit(System.Nullable<Parser.TSQL.Base.SizeUnit> value)
    {
        _intervalUnit = value;
    }

    #endregion
    #region Properties

    /// <summary>
    /// The five options are held in _from, _to, _increment, _interval and _addType, in that order.
    /// All share the SqlExpression type, so the compiler does not stop a value going into the wrong
    /// slot.
    /// </summary>
    [Parser.Base.Child]
    internal SqlExpression FirstOption
    {
        get
        {
            return _from;
        }
        // Only the incoming node is re-parented, and null simply empties the slot; the same holds
        // for every option setter below.
        set
        {
            this._from = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression SecondOption
    {
        get
        {
            return _to;
        }
        set
        {
            this._to = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression ThirdOption
    {
        get
        {
            return _increment;
        }
        set
        {
            this._increment = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression FourthOption
    {
        get
        {
            return _interval;
        }
        set
        {
            this._interval = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal SqlExpression FifthOption
    {
        get
        {
            return _addType;
        }
        set
        {
            this._addType = value;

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
            return StringResolver.GetString(-322572346);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Options are visited in fixed order, First through Fifth. An empty slot is skipped: if
        // SecondOption is null, ThirdOption is visited next. Visitors therefore cannot use
        // position to tell which option they received.
        if (FirstOption != null)
        {
            visitor.Visit(FirstOption);
        }
        if (SecondOption != null)
        {
            visitor.Visit(SecondOption);
        }
        if (ThirdOption != null)
        {
            visitor.Visit(ThirdOption);
        }
        if (FourthOption != null)
        {
            visitor.Visit(FourthOption);
        }
        if (FifthOption != null)
        {
            visitor.Visit(FifthOption);
        }
        // Base children are visited after all five options.
        base.AcceptChildren(ref visitor);
    }

    #endregion

    #region Fields

    private bool _isExponent;

    private bool _isEachInterval;

    /// <summary>
    /// size unit for from
    /// </summary>
    private Parser.TSQL.Base.SizeUnit? _fromUnit;

    /// <summary>
    /// size unit for to
    /// </summary>
    private Parser.TSQL.Base.SizeUnit? _toUnit;

    /// <summary>
    /// size unit for interval
    /// </summary>
    private Parser.TSQL.Base.SizeUnit? _intervalUnit;

    private SqlExpression _from;

    private SqlExpression _to;

    private SqlExpression _increment;

    private SqlExpression _interval;

    private SqlExpression _addType;

    #endregion
}
