/*
 * Walks a syntax tree collecting the name nodes whose text range contains Offset; Results must be
 * assigned before visiting.
 */
using Parser.Base.Interfaces.Ast;

namespace Parser.Base;

public struct NamesAtOffsetVisitor : IChildVisitor
{
    public int Offset;
    public List<AstNode> Results;

    public void Visit(AstNode child)
    {
        if (child.TextRange.Contains(Offset))
        {
            if (child is IFullName or IIdentifier { ParentNode: not IFullName })
            {
                Results.Add(child);
            }
        }
        // Recursion continues into every child, including outside the range; by reference, so
        // Offset and Results carry through.
        child.AcceptChildren(ref this);
    }
}
