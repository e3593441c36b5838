/*
 * Holds three optional expressions, StartWithDate, NextDate and Interval, each linked to the
 * clause when set and visited in that order, with nulls skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MvLogPurgeClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Typed as Expression, so any expression node is accepted; nothing here limits it to a date.
    /// </summary>
    [Child] public Expression StartWithDate
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression NextDate
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Expression Interval
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322539557);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // If only Interval is set, the visitor gets one call before the base walk.
        if (StartWithDate != null) visitor.Visit(StartWithDate);
        if (NextDate != null) visitor.Visit(NextDate);
        if (Interval != null) visitor.Visit(Interval);
        base.AcceptChildren(ref visitor);
    }
}
