/*
 * Represents an ALTER TRIGGER statement: the trigger's name, the table it sits on, its body
 * statements, and the ON target, timing and event kinds. Name, TableName and Body are parented to
 * this node on init and visited in that order. On, Time and Events are plain data and are never
 * passed to the visitor.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class AlterTrigger : Statement
{
    /// <summary>
    /// Backing fields for the enum-valued properties below, written only through their init
    /// accessors.
    /// </summary>
    private TriggerOnType _triggerOnType;
    private TriggerActionTime _triggerActionTime;
    private TriggerEventType[] _triggerEventType;

    public AlterTrigger(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public FullName Name
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public FullName TableName
    {
        get;
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Null entries in the body are skipped both when parenting and when visiting, and an empty
    /// body adds nothing to the walk.
    /// </summary>
    [Child] public Statement[] Body
    {
        get;
        set
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public TriggerOnType On
    {
        get => _triggerOnType;
        set => _triggerOnType = value;
    }

    public TriggerActionTime Time
    {
        get => _triggerActionTime;
        set => _triggerActionTime = value;
    }

    public TriggerEventType[] Events
    {
        get => _triggerEventType;
        set => _triggerEventType = value;
    }

    public override string NodeName => nameof(AlterTrigger);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name != null)
        {
            visitor.Visit(Name);
        }

        if (TableName != null)
        {
            visitor.Visit(TableName);
        }

        if (Body != null)
        {
            foreach (var c in Body)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
