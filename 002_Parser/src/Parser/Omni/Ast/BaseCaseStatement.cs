/*
 * Abstract base for CASE statements, shared by the concrete CASE forms that derive from it. It
 * holds the branch items, an optional end label and the ELSE statement list. AcceptChildren visits
 * the end label first, then each branch item, then each ELSE statement, skipping nulls, and then
 * the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public abstract class BaseCaseStatement : Statement
{
    private readonly CaseItem[] _items;

    protected BaseCaseStatement(TextRange textRange) : base(textRange)
    {
    }
    
    [Child] public Identifier? EndLabel { get; init {
        field = value;
        value?.SetParentNode(this);
    } }

    [Child] public CaseItem[] Items
    {
        get => _items;
        init
        {
            _items = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    /// <summary>
    /// Null entries are skipped both when parenting and when visiting, and an empty ELSE list adds
    /// nothing to the walk.
    /// </summary>
    [Child] public Statement[] ElseStatements
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var i in value)
                {
                    i?.SetParentNode(this);
                }
            }
        }
    }

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (EndLabel != null)
        {
            visitor.Visit(EndLabel);
        }
        
        if (Items != null)
        {
            foreach (var c in Items)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }
        
        if (ElseStatements != null)
        {
            foreach (var c in ElseStatements)
            {
                if (c != null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
