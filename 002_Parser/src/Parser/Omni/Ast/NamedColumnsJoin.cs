/*
 * Holds a list of column identifiers and an optional alias, both linked to this node on
 * assignment.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NamedColumnsJoin(TextRange textRange) : AstNode(textRange)
{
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

    [Child] public Identifier Alias
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => NodeNameProvider.GetString(-322539544);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Alias is visited before the columns, which is the reverse of their declaration order.
        // Null columns are skipped, and an absent alias leaves just the column list.
        if (Alias != null)
            visitor.Visit(Alias);
        if (Columns != null)
            foreach (var c in Columns)
                if (c != null) visitor.Visit(c);
        base.AcceptChildren(ref visitor);
    }
}
