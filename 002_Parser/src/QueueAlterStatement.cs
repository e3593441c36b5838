/*
 * Node for an action on a message queue. It holds an action kind as a plain enum field, the
 * queue's simple name, an on/off option node and an owned list of parenthesized setting nodes.
 * Setters make this node the parent of what they receive, and the list owns its entries. Traversal
 * visits the name, then the option, then each setting, before the base node's children.
 */
#pragma warning disable CS1591

using Parser.Base;
using Parser.Base.Interfaces;
using Parser.TSQL;
using Parser.TSQL.Base;

/// <summary>
/// Manage Queue Action
/// </summary>
internal sealed class QueueAlterStatement : Parser.Base.AstNode
{
    #region Constructors

    /// <summary>Constructor</summary>
    /// <param name="range">Text range</param>
    public QueueAlterStatement(Parser.Base.TextRange range) : base(range)
    {
    }

    #endregion

    #region Methods

    internal Parser.TSQL.Base.QueueActionType GetActionType()
    {
        return _actionType;
    }

    /// <summary>
    /// Stored as given; no child is required or cleared to match the chosen action.
    /// </summary>
    internal void SetActionType(Parser.TSQL.Base.QueueActionType value)
    {
        _actionType = value;
    }

    #endregion
    #region Properties

    /// <summary>
    /// Queue is stored in _receiveScript and Options in _addStatement; the field names do not
    /// describe what they hold.
    /// </summary>
    [Parser.Base.Child]
    internal SimpleName Queue
    {
        get
        {
            return _receiveScript;
        }
        set
        {
            this._receiveScript = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    [Parser.Base.Child]
    internal OnOffOptionNode Options
    {
        get
        {
            return _addStatement;
        }
        set
        {
            this._addStatement = value;

            if (value != null)
            {
                value.SetParentNode(this);
            }
        }
    }

    /// <summary>
    /// Backed by _sendScript and created on first read with this statement as owner. It never
    /// returns null, so settings can be appended directly.
    /// </summary>
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<ParenthesizedNode3> Settings
    {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get
        {
            return _sendScript ??= new Parser.Base.OwnedList<ParenthesizedNode3>(this);
        }
    }

    /// <inheritdoc/>
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322563462);
        }
    }

    #endregion

    #region Methods



    /// <inheritdoc/>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Queue != null)
        {
            visitor.Visit(Queue);
        }
        if (Options != null)
        {
            visitor.Visit(Options);
        }
        if (Settings != null)
        {
            foreach (var child in Settings)
            {
                // Null entries are passed over, and visiting follows list order.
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

    /// <summary>
    /// Action type.
    /// </summary>
    private Parser.TSQL.Base.QueueActionType _actionType;

    private Parser.Base.OwnedList<ParenthesizedNode3> _sendScript;

    private SimpleName _receiveScript;

    private OnOffOptionNode _addStatement;

    #endregion
}
