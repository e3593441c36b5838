/*
 * Models DROP FUNCTION with two child lists: plain qualified names, and items that each pair a
 * name with a parameter list. Both arrays parent their non-null elements on assignment. Traversal
 * visits every name before any item, then the base children, skipping nulls at both levels.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class DropFunction : Statement
{
    public DropFunction(TextRange textRange) 
        : base(textRange)
    {
    }

    [Child]
    public FullName[] Names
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

    /// <summary>
    /// Neither array has a default, so either may be null; AcceptChildren checks each one
    /// separately.
    /// </summary>
    [Child]
    public DropFunctionItem[] Items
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
    
    /// <summary>
    /// These three flags carry options only and are never visited.
    /// </summary>
    public bool IfExists { get; init; }

    public bool Cascade { get; init; }

    public bool Restrict { get; init; }

    public override string NodeName => "DROP FUNCTION";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Names != null)
        {
            foreach (var child in Names)
            {
                if (child != null) visitor.Visit(child);
            }
        }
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
