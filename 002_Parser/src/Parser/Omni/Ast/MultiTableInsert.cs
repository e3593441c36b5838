/*
 * Subclause combining an optional ConditionalInsertClause, a source Subquery, an
 * ErrorLoggingClause and a list of MultiTableInsertItem entries, each linked to this node when
 * assigned.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MultiTableInsert(TextRange textRange) : Subclause(textRange)
{
    [Child] public ConditionalInsertClause ConditionalInsertClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public Subquery Subquery
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// This clause is separate from the ErrorLogging that each MultiTableInsertItem may hold; the
    /// two are linked and visited independently.
    /// </summary>
    [Child] public ErrorLoggingClause ErrorLogging
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public MultiTableInsertItem[] Items
    {
        get;
        init
        {
            field = value;
            if (value != null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322540443);

    /// <summary>
    /// Visits ConditionalInsertClause, Subquery and ErrorLogging, then the items in array order, so
    /// the subquery is reached before any item. Null children and null items are skipped, and the
    /// base walk runs last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ConditionalInsertClause != null)
            visitor.Visit(ConditionalInsertClause);
        if (Subquery != null)
            visitor.Visit(Subquery);
        if (ErrorLogging != null)
            visitor.Visit(ErrorLogging);

        if (Items != null)
            foreach (var c in Items)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
