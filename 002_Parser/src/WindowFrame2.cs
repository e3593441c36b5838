using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;

internal sealed class WindowFrame2 : AstNode
{
    private FrameKind myFrameKind;
    private bool myExcludeCurrent;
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

    public override string NodeName => "WindowingClause";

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
