/*
 * Statement node for a table rename. It holds an array of old-to-new name pairs, so one statement
 * may carry several renames. Each non-null pair is parented to this statement and visited in array
 * order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>ALTER TABLE t RENAME TO new_name</c>
/// </summary>
public sealed class RenameTable(TextRange textRange) : Statement(textRange)
{
    [Child]
    public RenameTableItem[]? Items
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

    public override string NodeName => nameof(RenameTable);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The pairs are visited in the order they were stored, and null pairs are skipped.
        if (Items is not null)
            foreach (var c in Items)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
