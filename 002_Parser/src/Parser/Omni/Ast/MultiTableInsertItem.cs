/*
 * One insert entry made of an InsertIntoClause, an optional ValuesClause and an optional
 * ErrorLoggingClause. Each is linked to the item when set and visited in that order, with nulls
 * skipped.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MultiTableInsertItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public InsertIntoClause InsertInto
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// A null Values leaves only InsertInto and ErrorLogging for the visitor.
    /// </summary>
    [Child] public ValuesClause Values
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child] public ErrorLoggingClause ErrorLogging
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322539636);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (InsertInto != null)
            visitor.Visit(InsertInto);
        if (Values != null)
            visitor.Visit(Values);
        if (ErrorLogging != null)
            visitor.Visit(ErrorLogging);
        base.AcceptChildren(ref visitor);
    }
}
