/*
 * Holds a list of referencing-clause items. Each non-null item is parented to this node and
 * visited in array order, before the base class call.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public class ReferencingClause(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public ReferencingClauseItem[]? Items
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ReferencingClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null array visits nothing. Null items are skipped.
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
