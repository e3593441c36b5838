/*
 * Holds the expression list of a range VALUES clause. Each non-null expression is parented to this
 * node and visited in array order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

public sealed class RangeValuesClause(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Expression[]? Items
    {
        get;
        init
        {

            // A null array and null elements are both allowed. Neither causes an error here or in
            // AcceptChildren.
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }
    public override string NodeName => nameof(RangeValuesClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {

        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
