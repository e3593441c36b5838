/*
 * Window specification node that owns partition expressions, ordering items, a frame kind, a
 * BETWEEN flag and start and end bounds; ToOmniOver converts them into an Omni OverClause. The
 * partition and ordering lists are converted first and shared by both result shapes. The frame
 * kind then decides whether an analytic clause with a windowing part is built, and ToOmniBound
 * gives the Omni types for each bound. AcceptChildren visits the bounds, then the partitions, then
 * the orderings.
 */
using System.Linq;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class WindowFrame2 : AstNode
{
    /// <summary>
    /// While this is FrameKind.Invalid, ToOmniOver emits no windowing part; Rows maps to Rows, and
    /// every other kind maps to Range.
    /// </summary>
    private FrameKind myFrameKind;
    /// <summary>
    /// Read by ToOmniOver as the BETWEEN switch: when true, both Start and End are read as bounds.
    /// </summary>
    private bool myExcludeCurrent;
    /// <summary>
    /// Created on the first read of Partitions, with this node as owner, so the Count checks in
    /// ToOmniOver also allocate the lists.
    /// </summary>
    private OwnedList<Expression>? myPartitions;
    private OwnedList<OrderByItem2>? myOrderings;
    private WindowFrameNode myStart;
    private WindowFrameNode myEnd;

    public WindowFrame2(TextRange textRange) : base(textRange)
    {
    }

    internal FrameKind GetFrameKind() => myFrameKind;

    internal void SetFrameKind(FrameKind value) => myFrameKind = value;

    internal bool GetExcludeCurrent() => myExcludeCurrent;

    internal void SetExcludeCurrent(bool value) => myExcludeCurrent = value;

    [Child] internal WindowFrameNode Start
    {
        get => myStart;
        set
        {
            myStart = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal WindowFrameNode End
    {
        get => myEnd;
        set
        {
            myEnd = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OwnedList<Expression> Partitions
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => myPartitions ??= new(this);
    }

    [Child] internal OwnedList<OrderByItem2> Orderings
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => myOrderings ??= new(this);
    }

    /// <summary>
    /// Builds Omni's OVER clause as the T-SQL converters do: with a ROWS or RANGE frame, the
    /// partitions, orderings and frame go into an analytic clause; without one, the partitions and
    /// orderings stand on the clause and its type tells which of them are given. A bound Omni holds
    /// no form for (a single FOLLOWING bound, UNBOUNDED at the wrong end) becomes Invalid.
    /// </summary>
    internal Parser.Omni.Ast.OverClause ToOmniOver()
    {
        // An empty list gives a null partition clause rather than an empty one, and the Type
        // choice below relies on that.
        var partition = Partitions.Count == 0 ? null : new Parser.Omni.Ast.QueryPartitionClause(TextRange)
        {
            Expressions = Partitions.Select(p => p.AsOmniExpression()).ToArray()
        };
        // Each OrderByItem2 becomes one DescendableExpression holding a single expression. SortKey
        // is dereferenced, so it must be set. A nulls order other than First or Last maps to None.
        var orderBy = Orderings.Count == 0 ? null : new Parser.Omni.Ast.OrderByClause(TextRange)
        {
            Items = Orderings.Select(o => new Parser.Omni.Ast.DescendableExpression(o.TextRange)
            {
                Expressions = [o.SortKey.AsOmniExpression()],
                Descending = o.GetSortDirection() == SortDirection.Desc,
                NullsSortOrder = o.GetNullsOrder() switch
                {
                    NullsOrder.First => Parser.Omni.NullsSortOrderOption.First,
                    NullsOrder.Last => Parser.Omni.NullsSortOrderOption.Last,
                    _ => Parser.Omni.NullsSortOrderOption.None,
                },
            }).ToArray()
        };
        // Type follows from which clauses exist: both give QueryPartitionOrder, ordering alone
        // gives Order, partition alone gives QueryPartition, and neither gives Empty.
        if (GetFrameKind() == FrameKind.Invalid)
            return new Parser.Omni.Ast.OverClause(TextRange)
            {
                Type = orderBy is not null ? partition is not null ? Parser.Omni.OverClauseType.QueryPartitionOrder : Parser.Omni.OverClauseType.Order
                    : partition is not null ? Parser.Omni.OverClauseType.QueryPartition : Parser.Omni.OverClauseType.Empty,
                QueryPartition = partition,
                OrderBy = orderBy,
            };

        // A BETWEEN frame (ExcludeCurrent) reads Start and End as its two bounds; a single bound
        // stands in Start.
        var between = GetExcludeCurrent();
        // From here on Start is dereferenced, so it must be set whenever the frame kind is not
        // Invalid, and End must be set too when the BETWEEN flag is on. Example: a non-BETWEEN
        // Rows frame whose Start is unbounded and preceding gives WindowType UnboundedPreceding,
        // with ExpressionPreceeding taken from Start.Offset if there is one and both Between types
        // left Invalid.
        return new Parser.Omni.Ast.OverClause(TextRange)
        {
            Type = Parser.Omni.OverClauseType.Analytic,
            AnalyticClause = new Parser.Omni.Ast.AnalyticClause(TextRange)
            {
                Partition = partition,
                OrderBy = orderBy,
                Windowing = new Parser.Omni.Ast.WindowingClause(TextRange)
                {
                    Type = GetFrameKind() == FrameKind.Rows ? Parser.Omni.WindowingClauseType.Rows : Parser.Omni.WindowingClauseType.Range,
                    WindowType = between ? Parser.Omni.WindowingClauseWindowType.Between : ToOmniBound(Start).Single,
                    ExpressionPreceeding = between ? null : Start.Offset?.AsOmniExpression(),
                    BetweenFromType = between ? ToOmniBound(Start).From : Parser.Omni.WindowingClauseFromType.Invalid,
                    BetweenToType = between ? ToOmniBound(End).To : Parser.Omni.WindowingClauseToType.Invalid,
                    ExpressionBetweenFrom = between ? Start.Offset?.AsOmniExpression() : null,
                    ExpressionBetweenTo = between ? End.Offset?.AsOmniExpression() : null,
                },
            },
        };
    }

    /// <summary>
    /// What a bound is in Omni's terms when it stands alone, starts a BETWEEN or ends one.
    /// </summary>
    private static (Parser.Omni.WindowingClauseWindowType Single, Parser.Omni.WindowingClauseFromType From, Parser.Omni.WindowingClauseToType To) ToOmniBound(WindowFrameNode bound)
    {
        // Exclusive is tested first, so an exclusive bound maps to CurrentRow in all three roles,
        // whatever its direction or unbounded flag.
        if (bound.GetIsExclusive())
            return (Parser.Omni.WindowingClauseWindowType.CurrentRow, Parser.Omni.WindowingClauseFromType.CurrentRow, Parser.Omni.WindowingClauseToType.CurrentRow);
        var preceding = bound.GetDirection() == FrameDirection.Preceding;
        // An unbounded bound has one valid role per direction: a preceding one may stand alone or
        // start a BETWEEN, and a following one may only end it; the remaining slots get Invalid.
        if (bound.GetIsUnbounded())
            return preceding
                ? (Parser.Omni.WindowingClauseWindowType.UnboundedPreceding, Parser.Omni.WindowingClauseFromType.UnboundedPreceding, Parser.Omni.WindowingClauseToType.Invalid)
                : (Parser.Omni.WindowingClauseWindowType.Invalid, Parser.Omni.WindowingClauseFromType.Invalid, Parser.Omni.WindowingClauseToType.UnboundedFollowing);
        // An offset bound that is preceding is valid in all three roles, and one that is following
        // is valid only inside a BETWEEN. Example: a Start with an offset and direction following,
        // and an unbounded following End, give From ExpressionFollowing and To UnboundedFollowing.
        return preceding
            ? (Parser.Omni.WindowingClauseWindowType.ExpressionPreceding, Parser.Omni.WindowingClauseFromType.ExpressionPreceding, Parser.Omni.WindowingClauseToType.ExpressionPreceding)
            : (Parser.Omni.WindowingClauseWindowType.Invalid, Parser.Omni.WindowingClauseFromType.ExpressionFollowing, Parser.Omni.WindowingClauseToType.ExpressionFollowing);
    }

    public override string NodeName => "WindowingClause";

    /// <summary>
    /// Visits Start, End, Partitions, then Orderings, which differs from the field order. Reading
    /// the two list properties here creates them if they are absent.
    /// </summary>
    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = Start;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = End;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = Partitions;
            if (child is not null)
            {
                foreach (var expression in child)
                {
                    if (expression is not null) visitor.Visit(expression);
                }
            }
        }

        {
            var child = Orderings;
            if (child is not null)
            {
                foreach (var ordering in child)
                {
                    if (ordering is not null) visitor.Visit(ordering);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
} // class WindowFrame2
