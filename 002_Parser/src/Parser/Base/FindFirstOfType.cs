/*
 * Searches depth-first, each node before its children, and keeps the first T in Result. Later
 * visits return at once, and a match is not descended into.
 */
namespace Parser.Base;

/// <summary>
/// Visitor that finds the first descendant of a specific type.
/// </summary>
public struct FindFirstOfType<T> : IChildVisitor where T : AstNode
{
    public T? Result;

    public void Visit(AstNode child)
    {
        if (Result is not null) return;

        if (child is T typed)
        {
            Result = typed;
            return;
        }

        child.AcceptChildren(ref this);
    }
}
