/*
 * Collects the parts of a trigger definition under one statement node: a name, an owner, timing,
 * events, scope, several on/off option nodes and an ordered list of columns. Every single-valued
 * part is set through a property that also records this node as that part's parent, so the tree
 * can be walked upward from any child. The column list is created on the first read of
 * TriggerColumns. AcceptChildren hands the parts to a visitor in a fixed order that differs from
 * the field declaration order: the columns, although declared first, are visited last.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class CreateTableStatement8 : Statement
{
    /// <summary>
    /// Lazily created by TriggerColumns; null means the list was never read, and AcceptChildren
    /// then skips it.
    /// </summary>
    private OwnedList<LeafNode> triggerColumns;
    private SimpleName triggerName;
    private OnOffOptionNode triggerTable;
    private OnOffOptionNode triggerBody;
    private OnOffOptionNode triggerCondition;
    private FullyQualifiedNameNode triggerTiming;
    private SqlExpression triggerEvents;
    private QuotedStringLiteral triggerScope;
    private OnOffOptionNode triggerAction;
    private SimpleName triggerOwner;

    [Child]
    internal SimpleName TriggerName
    {
        get => triggerName;
        set
        {
            triggerName = value;
            // Reassigning any of these properties replaces the field but leaves the previous
            // child's parent link as it was.
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode TriggerTable
    {
        get => triggerTable;
        set
        {
            triggerTable = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode TriggerBody
    {
        get => triggerBody;
        set
        {
            triggerBody = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode TriggerCondition
    {
        get => triggerCondition;
        set
        {
            triggerCondition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode TriggerTiming
    {
        get => triggerTiming;
        set
        {
            triggerTiming = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SqlExpression TriggerEvents
    {
        get => triggerEvents;
        set
        {
            triggerEvents = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QuotedStringLiteral TriggerScope
    {
        get => triggerScope;
        set
        {
            triggerScope = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OnOffOptionNode TriggerAction
    {
        get => triggerAction;
        set
        {
            triggerAction = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName TriggerOwner
    {
        get => triggerOwner;
        set
        {
            triggerOwner = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<LeafNode> TriggerColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => triggerColumns ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322554514);

    public CreateTableStatement8(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Fixed visiting order: name, table, body, condition, timing, events, scope, action, owner,
    /// then each non-null column, then the base children. Unset parts are skipped, so the position
    /// in the walk does not identify a part.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (triggerName != null)
            visitor.Visit(triggerName);
        if (triggerTable != null)
            visitor.Visit(triggerTable);
        if (triggerBody != null)
            visitor.Visit(triggerBody);
        if (triggerCondition != null)
            visitor.Visit(triggerCondition);
        if (triggerTiming != null)
            visitor.Visit(triggerTiming);
        if (triggerEvents != null)
            visitor.Visit(triggerEvents);
        if (triggerScope != null)
            visitor.Visit(triggerScope);
        if (triggerAction != null)
            visitor.Visit(triggerAction);
        if (triggerOwner != null)
            visitor.Visit(triggerOwner);
        if (triggerColumns != null)
            foreach (var child in triggerColumns)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
