/*
 * Defines four syntax-tree nodes whose children sit in private fields behind properties marked
 * [Child]. Each single-child setter stores the new node and, when it is not null, makes this node
 * its parent. List children live in an OwnedList that is created on first read with this node as
 * owner. AcceptChildren hands each present child to the visitor in a fixed order, single children
 * first and lists last, then calls the base class so its children follow. WithClauseNode2 also
 * turns its CTE list into the shared Omni WithClause.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class InnerQueryNode : ExpressionBase2
{
    /// <summary>
    /// Holds the Query child; while it is null the node passes nothing of its own to a visitor.
    /// </summary>
    private IdentifierExpression query;

    internal InnerQueryNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal IdentifierExpression Query
    {
        get
        {
            return query;
        }
        set
        {
            query = value;
            // SetParentNode runs only for a non-null value, so assigning null just clears the
            // slot.
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322511792);

    /// <summary>
    /// Visits Query if present, then defers to the base class, so the base class's children always
    /// come after it.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Query is not null)
        {
            visitor.Visit(Query);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class WithClauseNode2 : AstNode
{
    /// <summary>
    /// Stays null until CteItems is first read; the getter then creates it, so callers never see a
    /// null list.
    /// </summary>
    private OwnedList<CteNode> cteItems;

    public WithClauseNode2(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Converts each CteNode with BuildCte, in list order, into an array on a new WithClause that
    /// shares this node's TextRange. Two CteNodes give a two-element Ctes array in the same order,
    /// and with no CTEs the array is empty.
    /// </summary>
    internal Parser.Omni.Ast.WithClause ToWithClause()
    {
        return new Parser.Omni.Ast.WithClause(TextRange)
        {
            Ctes = CteItems.Select(cte => cte.BuildCte()).ToArray()
        };
    }

    [Child]
    internal OwnedList<CteNode> CteItems
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            // The ??= assignment builds the list once, owned by this node, and returns that same
            // instance on every later read.
            return cteItems ??= new OwnedList<CteNode>(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322518509);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Reading CteItems creates the empty list if none existed, so this check always passes;
        // null entries inside the list are skipped one by one.
        if (CteItems is not null)
        {
            foreach (var child in CteItems)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class CaseNode : Parser.TSQL.Base.Ast.Statement
{
    /// <summary>
    /// Each field backs one [Child] property. All start null and any may stay null, since
    /// AcceptChildren checks each one before visiting it.
    /// </summary>
    private SimpleName target;
    private SqlExpression condition;
    private QuotedStringLiteral body;
    private SqlExpression elseBody;
    private SimpleName finallyBlock;
    private PlatformTypeNode handler;

    public CaseNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Target
    {
        get
        {
            return target;
        }
        set
        {
            target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Condition
    {
        get
        {
            return condition;
        }
        set
        {
            condition = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Body
    {
        get
        {
            return body;
        }
        set
        {
            body = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression ElseBody
    {
        get
        {
            return elseBody;
        }
        set
        {
            elseBody = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName FinallyBlock
    {
        get
        {
            return finallyBlock;
        }
        set
        {
            finallyBlock = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal PlatformTypeNode Handler
    {
        get
        {
            return handler;
        }
        set
        {
            handler = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322553528);

    /// <summary>
    /// Visits Target, Condition, Body, ElseBody, FinallyBlock and Handler in that order, skipping
    /// any that are null, then the base class's children. A visitor sees them in this sequence
    /// whatever order the setters were called in.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null)
        {
            visitor.Visit(Target);
        }
        if (Condition is not null)
        {
            visitor.Visit(Condition);
        }
        if (Body is not null)
        {
            visitor.Visit(Body);
        }
        if (ElseBody is not null)
        {
            visitor.Visit(ElseBody);
        }
        if (FinallyBlock is not null)
        {
            visitor.Visit(FinallyBlock);
        }
        if (Handler is not null)
        {
            visitor.Visit(Handler);
        }
        base.AcceptChildren(ref visitor);
    }
}

internal sealed class BlockNode3 : Parser.Teradata.Ast.Statement
{
    /// <summary>
    /// These five settings are plain values reached through Get/Set methods rather than [Child]
    /// properties. AcceptChildren never visits them, and they keep their default (false or the
    /// enum's zero value) until set. IsEnd tells END (or ET) from BEGIN (or BT).
    /// </summary>
    private bool atomic;
    private bool isEnd;
    private Parser.Teradata.BeginEndKind beginEndKind;
    private bool noRecompute;
    private bool rowStore;
    /// <summary>
    /// Created lazily by the Items getter; unlike the single children, its entries are visited
    /// last, after Handler.
    /// </summary>
    private OwnedList<QueryLoggingNode> items;
    private LimitClause2 test;
    private QualifiedNameExpression thenBlock;
    private QualifiedNameExpression elseBlock;
    private ObjectDefinitionNode label;
    private BandClause handler;

    public BlockNode3(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetAtomic()
    {
        return atomic;
    }

    internal void SetAtomic(bool value)
    {
        atomic = value;
    }

    internal bool GetIsEnd() => isEnd;

    internal void SetIsEnd(bool value) => isEnd = value;

    internal Parser.Teradata.BeginEndKind GetBeginEndKind()
    {
        return beginEndKind;
    }

    internal void SetBeginEndKind(Parser.Teradata.BeginEndKind value)
    {
        beginEndKind = value;
    }

    internal bool GetNoRecompute()
    {
        return noRecompute;
    }

    internal void SetNoRecompute(bool value)
    {
        noRecompute = value;
    }

    internal bool GetRowStore()
    {
        return rowStore;
    }

    internal void SetRowStore(bool value)
    {
        rowStore = value;
    }

    [Child]
    internal LimitClause2 Test
    {
        get
        {
            return test;
        }
        set
        {
            test = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression ThenBlock
    {
        get
        {
            return thenBlock;
        }
        set
        {
            thenBlock = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression ElseBlock
    {
        get
        {
            return elseBlock;
        }
        set
        {
            elseBlock = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ObjectDefinitionNode Label
    {
        get
        {
            return label;
        }
        set
        {
            label = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal BandClause Handler
    {
        get
        {
            return handler;
        }
        set
        {
            handler = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<QueryLoggingNode> Items
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get
        {
            return items ??= new OwnedList<QueryLoggingNode>(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322621277);

    /// <summary>
    /// Single children go first in the order Test, ThenBlock, ElseBlock, Label, Handler, then each
    /// non-null entry of Items in list order, and the base class last. With only Handler and two
    /// items set, the visitor gets Handler, item 1, item 2.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Test is not null)
        {
            visitor.Visit(Test);
        }
        if (ThenBlock is not null)
        {
            visitor.Visit(ThenBlock);
        }
        if (ElseBlock is not null)
        {
            visitor.Visit(ElseBlock);
        }
        if (Label is not null)
        {
            visitor.Visit(Label);
        }
        if (Handler is not null)
        {
            visitor.Visit(Handler);
        }
        if (Items is not null)
        {
            foreach (var child in Items)
            {
                if (child is not null)
                {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
