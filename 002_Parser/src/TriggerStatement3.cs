/*
 * A Teradata trigger statement node. The timing, event, for-each, temporal and body-form settings,
 * the enabled keyword and three flags are plain values behind Get/Set pairs and are never visited.
 * Its children are two qualified names with their option nodes, a single condition expression and
 * three owned lists of IdentifierNode, TriggerReferenceNode and Statement. Each is linked back to
 * this node when set, and AcceptChildren visits the single children before the lists.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class TriggerStatement3 : Statement
{
    /// <summary>
    /// The flags default to false; nothing in this class checks them against each other or against
    /// the enum settings.
    /// </summary>
    private bool _flagOne;
    private EnabledKw _enabledKw;
    private TriggerTiming _triggerTiming;
    private TemporalQualifierKind _temporalKind;
    private TemporalDim _temporalDimension;
    private TriggerEvent _triggerEvent;
    private TriggerForEach _triggerForEach;
    private BodyForm _bodyForm;
    private bool _flagTwo;
    private bool _flagThree;
    /// <summary>
    /// The three lists start null and are built on first read of their properties, each owned by
    /// this node.
    /// </summary>
    private OwnedList<IdentifierNode> _conditions;
    private OwnedList<TriggerReferenceNode> _actions;
    /// <summary>
    /// Body holds the same Statement type this class derives from, so a trigger body can contain
    /// other statements, including another TriggerStatement3.
    /// </summary>
    private OwnedList<Statement> _body;
    private QualifiedNameExpression _first;
    private NamedNodeBase _firstOptions;
    private QualifiedNameExpression _second;
    private NamedNodeBase _secondOptions;
    /// <summary>
    /// A single expression child, separate from the Conditions list of IdentifierNode entries; both
    /// are visited, this one first.
    /// </summary>
    private Expression _condition;

    public TriggerStatement3(TextRange range)
        : base(range)
    {
    }

    internal bool GetFlagOne()
    {
        return _flagOne;
    }

    internal void SetFlagOne(bool value)
    {
        this._flagOne = value;
    }

    internal EnabledKw GetEnabledKeyword()
    {
        return _enabledKw;
    }

    internal void SetEnabledKeyword(EnabledKw value)
    {
        _enabledKw = value;
    }

    internal TriggerTiming GetTiming()
    {
        return _triggerTiming;
    }

    internal void SetTiming(TriggerTiming value)
    {
        _triggerTiming = value;
    }

    internal TemporalQualifierKind GetTemporalKind()
    {
        return _temporalKind;
    }

    internal void SetTemporalKind(TemporalQualifierKind value)
    {
        _temporalKind = value;
    }

    internal TemporalDim GetTemporalDimension()
    {
        return _temporalDimension;
    }

    internal void SetTemporalDimension(TemporalDim value)
    {
        _temporalDimension = value;
    }

    internal TriggerEvent GetTriggerEvent()
    {
        return _triggerEvent;
    }

    internal void SetTriggerEvent(TriggerEvent value)
    {
        _triggerEvent = value;
    }

    internal TriggerForEach GetForEach()
    {
        return _triggerForEach;
    }

    internal void SetForEach(TriggerForEach value)
    {
        _triggerForEach = value;
    }

    internal BodyForm GetBodyForm()
    {
        return _bodyForm;
    }

    internal void SetBodyForm(BodyForm value)
    {
        _bodyForm = value;
    }

    internal bool GetFlagTwo()
    {
        return _flagTwo;
    }

    internal void SetFlagTwo(bool value)
    {
        _flagTwo = value;
    }

    internal bool GetFlagThree()
    {
        return _flagThree;
    }

    internal void SetFlagThree(bool value)
    {
        _flagThree = value;
    }

    /// <summary>
    /// Setting any single child records this node as its parent; assigning null clears the slot
    /// with no parent call.
    /// </summary>
    [Child]
    internal QualifiedNameExpression First { get => _first; set { _first = value; value?.SetParentNode(this); } }

    [Child]
    internal NamedNodeBase FirstOptions { get => _firstOptions; set { _firstOptions = value; value?.SetParentNode(this); } }

    [Child]
    internal QualifiedNameExpression Second { get => _second; set { _second = value; value?.SetParentNode(this); } }

    [Child]
    internal NamedNodeBase SecondOptions { get => _secondOptions; set { _secondOptions = value; value?.SetParentNode(this); } }

    [Child]
    internal Expression Condition { get => _condition; set { _condition = value; value?.SetParentNode(this); } }

    [Child]
    internal OwnedList<IdentifierNode> Conditions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _conditions ?? (_conditions = new OwnedList<IdentifierNode>(this));
    }

    [Child]
    internal OwnedList<TriggerReferenceNode> Actions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _actions ?? (_actions = new OwnedList<TriggerReferenceNode>(this));
    }

    [Child]
    internal OwnedList<Statement> Body
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _body ?? (_body = new OwnedList<Statement>(this));
    }

    public override string NodeName => StringResolver.GetString(-322514734);

    /// <summary>
    /// Visit order: First, FirstOptions, Second, SecondOptions, Condition, then the Conditions,
    /// Actions and Body entries in list order, skipping nulls everywhere.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
        {
            visitor.Visit(First);
        }

        if (FirstOptions != null)
        {
            visitor.Visit(FirstOptions);
        }

        if (Second != null)
        {
            visitor.Visit(Second);
        }

        if (SecondOptions != null)
        {
            visitor.Visit(SecondOptions);
        }

        if (Condition != null)
        {
            visitor.Visit(Condition);
        }

        // Each list getter creates an empty owned list when none exists, so visiting a fresh node
        // allocates three empty lists.
        if (Conditions != null)
        {
            foreach (var n in Conditions)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        if (Actions != null)
        {
            foreach (var n in Actions)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        if (Body != null)
        {
            foreach (var n in Body)
            {
                if (n != null)
                    visitor.Visit(n);
            }
        }

        // The base implementation runs only after all of this node's own children.
        base.AcceptChildren(ref visitor);
    }
}
