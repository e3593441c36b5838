/*
 * Read-only list of syntax nodes that calls SetParentNode with the owning node on each node it
 * adds, inserts or bulk-adds. The backing list is created lazily, so empty owners allocate
 * nothing.
 */
using Parser.Base.Interfaces.Ast;

namespace Parser.Base;

public sealed class OwnedList<T>(AstNode parent) : IReadOnlyList<T> 
    where T : AstNode
{
    private const int DefaultCapacity = 4;
    /// <summary>
    /// Shared empty list used only for enumeration when no backing list exists; _content is never
    /// assigned to it, so it stays empty.
    /// </summary>
    private static readonly List<T> Empty = new(0);
    private List<T>? _content;

    public int Count => _content?.Count ?? 0;
    
    public bool Any => Count > 0;

    public T this[int index]
    {
        // The backing list exists only after an add or insert, so indexing a never-filled list
        // throws NullReferenceException.
        get => _content![index];
        set => _content![index] = value;
    }
    
    private List<T> EnsureInitialized() => _content ??= new List<T>(DefaultCapacity);
    
    public void Insert(int index, T value)
    {
        EnsureInitialized().Insert(index, value);
        value.SetParentNode(parent);
    }

    public void Add(T value)
    {
        EnsureInitialized().Add(value);
        if (value is AstNode node)
        {
            node.SetParentNode(parent);
        }
    }

    public void AddRange(IEnumerable<T> nodes)
    {
        if (nodes is ICollection<T> { Count: > 0 } collection)
        {
            // Presizes to the larger of the count and four: ten items give capacity ten, two give
            // four.
            var list = _content ?? (_content = new List<T>(Math.Max(collection.Count, DefaultCapacity)));
            foreach (var item in collection)
            {
                list.Add(item);
                if (item is AstNode node)
                {
                    node.SetParentNode(parent);
                }
            }
        }
        else
        {
            // An empty non-collection sequence leaves the backing list uncreated.
            foreach (var node in nodes)
            {
                EnsureInitialized().Add(node);
                if (node is AstNode astNode)
                {
                    astNode.SetParentNode(parent);
                }
            }
        }
    }

    public void Clear()
    {
        _content?.Clear();
    }

    internal void RemoveItem(T child)
    {
        _content?.Remove(child);
    }

    public void RemoveAt(int index) => _content?.RemoveAt(index);

    /// <summary>
    /// Returns the struct enumerator so foreach over an OwnedList does not box.
    /// </summary>
    public List<T>.Enumerator GetEnumerator() => (_content ?? Empty).GetEnumerator();
    
    IEnumerator<T> IEnumerable<T>.GetEnumerator()
    {
        return (_content ?? Empty).GetEnumerator();
    }
    
    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return (_content ?? Empty).GetEnumerator();
    }

    public override string ToString() => $"<List count={Count}>";
}
