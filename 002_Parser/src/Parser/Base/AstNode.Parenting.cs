/*
 * Helpers for the property setters of the Omni nodes: each stores a child node (or an array of
 * them) and makes this node the parent of whatever it stores. A null child or array is stored as
 * null and links nothing; SetParentNode keeps a parent that is already set.
 */
namespace Parser.Base;

public abstract partial class AstNode
{
    protected T Parent<T>(T node) where T : AstNode
    {
        node?.SetParentNode(this);
        return node;
    }

    protected T[] Parent<T>(T[] nodes) where T : AstNode
    {
        SetParents(nodes);
        return nodes;
    }

    protected void SetParent(AstNode node) => node?.SetParentNode(this);

    protected void SetParents<T>(IEnumerable<T> nodes) where T : AstNode
    {
        if (nodes == null)
            return;
        foreach (var node in nodes)
            node?.SetParentNode(this);
    }

    protected void SetNode<T>(ref T field, T node) where T : AstNode
    {
        field = node;
        SetParent(node);
    }

    protected void SetNodes<T>(ref T[] field, T[] nodes) where T : AstNode
    {
        field = nodes;
        SetParents(nodes);
    }

    protected void SetProperty<T>(ref T field, T node) where T : AstNode => SetNode(ref field, node);

    protected void SetProperty<T>(ref T[] field, T[] nodes) where T : AstNode => SetNodes(ref field, nodes);
}
