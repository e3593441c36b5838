/*
 * Visitor behind AstNode.WalkChildren: records each node with its depth, the starting Level for
 * the direct children, one more for their children, and so on, in preorder.
 */
namespace Parser.Base;

public struct WalkChildrenWithLevel : IChildVisitor
{
    public List<(AstNode Node, int Level)> Results;
    public int Level;

    public void Visit(AstNode child)
    {
        Results.Add((child, Level));
        Level++;
        child.AcceptChildren(ref this);
        Level--;
    }
}
