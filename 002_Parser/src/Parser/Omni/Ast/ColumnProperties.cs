/*
 * Groups a list of column property items under one node. Each non-null item is linked back to this
 * group on init and visited in array order before the base walk.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ColumnProperties(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public ColumnPropertiesItem[]? Items { get; init {field = value; if (value is not null) foreach (var i in value) i?.SetParentNode(this); } }

    public override string NodeName => "ColumnProperties";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Items is not null)
        {
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);
        }

        base.AcceptChildren(ref visitor);
    }
}
