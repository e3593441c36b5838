/*
 * Sets Found at the first visited node of type T, checking each node before its children, then
 * skips every later visit.
 */
namespace Parser.Base;

/// <summary>
/// Visitor that checks if any descendant is of a specific type.
/// </summary>
public struct HasDescendantOfType<T> : IChildVisitor where T : AstNode
{
    public bool Found;

    public void Visit(AstNode child)
    {
        if (Found) return;

        if (child is T)
        {
            Found = true;
            return;
        }

        child.AcceptChildren(ref this);
    }
}
