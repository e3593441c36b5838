/*
 * The OPTION clause of a statement: its query options in order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OptionClause(TextRange textRange) : AstNode(textRange)
{
    /// <summary>
    /// Null entries are kept in the array but get no parent here and are skipped in AcceptChildren;
    /// a null array leaves Options null.
    /// </summary>
    [Child] public QueryOption[]? Options { get; init { field = value; if (value != null) foreach (var item in value) item?.SetParentNode(this); } }

    public override string NodeName => nameof(OptionClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Options is not null)
            foreach (var item in Options)
                if (item is not null)
                    visitor.Visit(item);

        base.AcceptChildren(ref visitor);
    }
}
