/*
 * One event in a DML event clause: a type value plus update columns. Only the columns are child
 * nodes; each non-null column is parented on assignment and visited in order, while Type is never
 * visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class DmlEventClauseItem : AstNode
{
    public DmlEventClauseItem(TextRange textRange)
        : base(textRange)
    {
    }

    public DmlEventClauseItemType Type { get; init; }
    
    /// <summary>
    /// Null unless initialized; traversal skips a null array rather than failing.
    /// </summary>
    [Child]
    public Identifier[] UpdateColumns
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var child in value)
                    child?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => "DML EVENT CLAUSE ITEM";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (UpdateColumns != null)
        {
            foreach (var child in UpdateColumns)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
