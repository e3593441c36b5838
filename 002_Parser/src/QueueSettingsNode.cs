/*
 * Holds the settings of a queue: retention, poison handling, receiver and activation procedure as
 * on/off option nodes, a sender name, a timeout expression, an owned list of
 * QueueSettingActivationNode options and a QueueSettingType value. Each single child is reparented
 * when set, and the option list is created lazily with this node as owner. AcceptChildren visits
 * the six single children in declaration order, then the list, then the base class.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class QueueSettingsNode : AstNode
{
    [Child]
    internal OnOffOptionNode Retention
    {
        get => retention;
        set
        {
            retention = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionNode retention;

    [Child]
    internal OnOffOptionNode PoisonHandler
    {
        get => poisonHandler;
        set
        {
            poisonHandler = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionNode poisonHandler;

    /// <summary>
    /// Sender is the one SimpleName among these settings; the settings around it are on/off nodes,
    /// and Timeout is a general expression.
    /// </summary>
    [Child]
    internal SimpleName Sender
    {
        get => sender;
        set
        {
            sender = value;
            value?.SetParentNode(this);
        }
    }
    
    private SimpleName sender;

    [Child]
    internal OnOffOptionNode Receiver
    {
        get => receiver;
        set
        {
            receiver = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionNode receiver;

    [Child]
    internal SqlExpression Timeout
    {
        get => timeout;
        set
        {
            timeout = value;
            value?.SetParentNode(this);
        }
    }
    
    private SqlExpression timeout;

    [Child]
    internal OnOffOptionNode ActivationProcedure
    {
        get => activationProcedure;
        set
        {
            activationProcedure = value;
            value?.SetParentNode(this);
        }
    }
    
    private OnOffOptionNode activationProcedure;

    [Child]
    internal OwnedList<QueueSettingActivationNode> Options => options ??= new OwnedList<QueueSettingActivationNode>(this);
    private OwnedList<QueueSettingActivationNode> options;

    /// <summary>
    /// The setting kind is stored only here and is not part of the child walk; callers read it
    /// through GetQueueSetting.
    /// </summary>
    private QueueSettingType queueSetting;

    public QueueSettingsNode(TextRange range)
        : base(range)
    {
    }

    internal QueueSettingType GetQueueSetting()
    {
        return queueSetting;
    }

    internal void SetQueueSetting(QueueSettingType value)
    {
        queueSetting = value;
    }

    public override string NodeName => StringResolver.GetString(-322563480);

    /// <summary>
    /// With only Timeout and two options set, the visitor sees the timeout, then the two options in
    /// list order, then the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Retention != null)
            visitor.Visit(Retention);
        if (PoisonHandler != null)
            visitor.Visit(PoisonHandler);
        if (Sender != null)
            visitor.Visit(Sender);
        if (Receiver != null)
            visitor.Visit(Receiver);
        if (Timeout != null)
            visitor.Visit(Timeout);
        if (ActivationProcedure != null)
            visitor.Visit(ActivationProcedure);
        if (Options != null)
        {
            foreach (var item in Options)
                if (item != null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
