/*
 * Holds a list of LocalXmlIndexClauseItem nodes, links each non-null item to this clause when the
 * list is set, and passes the items to a visitor in array order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class LocalXmlIndexClause(TextRange textRange) : AstNode(textRange)
{
    [Child] public LocalXmlIndexClauseItem[] Items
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

    public override string NodeName => NodeNameProvider.GetString(-322540069);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null list or a null entry is skipped, so the visitor never receives null.
        if (Items != null)
            foreach (var c in Items)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
