/*
 * Groups an optional NewValuesClause, a list of column identifiers and a list of
 * MaterializedLogWithClauseItem nodes, each linked to this clause when assigned.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class MaterializedLogWithClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public NewValuesClause NewValuesClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Null elements in the array are stored but left unlinked, and AcceptChildren skips them.
    /// </summary>
    [Child] public Identifier[] Columns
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

    [Child] public MaterializedLogWithClauseItem[] Items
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

    public override string NodeName => NodeNameProvider.GetString(-322540394);

    /// <summary>
    /// A visitor sees NewValuesClause, then every column, then every item, with null entries
    /// skipped. An empty or null array adds no calls, and the base walk always runs last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (NewValuesClause != null)
            visitor.Visit(NewValuesClause);

        if (Columns != null)
            foreach (var c in Columns)
                if (c != null) visitor.Visit(c);

        if (Items != null)
            foreach (var n in Items)
                if (n != null) visitor.Visit(n);
        base.AcceptChildren(ref visitor);
    }
}
