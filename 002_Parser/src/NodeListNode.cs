/*
 * The select list of a query specification (QuerySpecification.SelectClause): one AssignmentNode2
 * per select item in Nodes, in written order.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class NodeListNode : AstNode
{
    private OwnedList<AssignmentNode2> _nodes;

    public NodeListNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<AssignmentNode2> Nodes
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _nodes ??= new OwnedList<AssignmentNode2>(this);
    }

    /// <summary>A select list with no source text that holds the given items.</summary>
    internal static NodeListNode CreateFrom(AssignmentNode2[] items)
    {
        var list = new NodeListNode(TextRange.Empty);
        list.Nodes.AddRange(items);
        return list;
    }

    public override string NodeName => nameof(NodeListNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_nodes != null)
        {
            foreach (var item in _nodes)
            {
                if (item != null)
                    visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
