/*
 * Searches depth-first, checking each node before its children, for the first T that Predicate
 * accepts. Predicate must be set, and `ref this` carries Result through the recursion.
 */
using System;

namespace Parser.Base;

/// <summary>
/// Visitor that finds the first descendant matching both type and predicate.
/// </summary>
public struct FindFirstOfTypeWhere<T> : IChildVisitor where T : AstNode
{
    public T Result;
    public Func<T, bool> Predicate;

    public void Visit(AstNode child)
    {
        if (Result is not null) return;

        if (child is T typed && Predicate(typed))
        {
            Result = typed;
            return;
        }

        child.AcceptChildren(ref this);
    }
}
