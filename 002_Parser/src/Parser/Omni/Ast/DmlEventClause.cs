/*
 * Groups DML event items under an optional target object. The init accessors set this clause as
 * the parent of OnObject and of every non-null item; AcceptChildren visits OnObject, then the
 * items in array order, then the base children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public class DmlEventClause : AstNode
{
    public DmlEventClause(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public FullName? OnObject
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Left null when not initialized, since there is no default; a null array and null entries are
    /// both skipped during traversal.
    /// </summary>
    [Child]
    public DmlEventClauseItem[] Items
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

    public override string NodeName => "DML EVENT CLAUSE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OnObject != null) visitor.Visit(OnObject);
        if (Items != null)
        {
            foreach (var child in Items)
            {
                if (child != null) visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
