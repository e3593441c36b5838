/*
 * Base type for syntax tree nodes: each node holds its source range and a parent link, and derived
 * nodes expose their children by overriding AcceptChildren. Every query over children builds a
 * struct visitor, passes it by reference to AcceptChildren and reads back the result fields it
 * filled, so a node with no override reports no children. Upward queries instead follow ParentNode
 * links from the nearest parent to the root, never including the node itself. Parent links are set
 * by whoever adds the node, and SetParentNode keeps only the first one.
 */
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using Parser.Base.Interfaces;

namespace Parser.Base;

public abstract partial class AstNode
{
    private TextRange _textRange;
    private AstNode _parentNode;

    /// <summary>
    /// The range is stored as given; the parent stays null until SetParentNode or the ParentNode
    /// setter assigns one.
    /// </summary>
    protected AstNode(TextRange range)
    {
        this._textRange = range;
    }

    public AstNode ParentNode
    {
        get => this._parentNode;
        set => this._parentNode = value;
    }

    public TextRange TextRange => this._textRange;

    /// <summary>
    /// Visits all direct child nodes of this AST node.
    /// Override in derived classes to iterate over their respective child nodes.
    /// </summary>
    /// <remarks>
    /// Called by <see cref="WalkChildren"/> to traverse the AST.
    /// </remarks>
    /// <param name="visitor">The callback invoked for each child node.</param>
    public virtual void AcceptChildren<TVisitor>(ref TVisitor visitor) where TVisitor : struct, IChildVisitor
    {
    }
    
    /// <summary>
    /// The visitor is passed by reference so whatever it records during the walk is read back from
    /// this same struct; a node without children yields an empty list.
    /// </summary>
    public IReadOnlyList<AstNode> DirectNonNullChildrenIncludingLists()
    {
        var v = new CollectDirectChildren { Results = new List<AstNode>(8) };
        AcceptChildren(ref v);
        return v.Results;
    }

    public IReadOnlyList<T> DirectNonNullChildrenIncludingListsOfType<T>() where T : AstNode
    {
        var v = new CollectDirectOfType<T> { Results = new List<T>(8) };
        AcceptChildren(ref v);
        return v.Results;
    }


    /// <summary>
    /// Both setters write straight into the stored range, so a node's range can be adjusted after
    /// creation, for example setting EndOffset once its last token is known.
    /// </summary>
    public int StartOffset { get => _textRange.Offset; set => _textRange.Offset = value; }
    public int EndOffset { get => _textRange.EndOffset; set => _textRange.EndOffset = value; }

    /// <summary>
    /// Retrieves the source text corresponding to this AST node from the lexer.
    /// </summary>
    /// <param name="lex">The lexer providing access to the original source text.</param>
    /// <returns>The substring of the source text that this node represents.</returns>
    public string Text(BaseLexer lex) => lex.GetText(this._textRange);

    /// <summary>
    /// An existing parent is kept: only the first call on a node takes effect, so moving a node to
    /// another owner needs the ParentNode setter.
    /// </summary>
    public void SetParentNode(AstNode parent)
    {
        if (this.ParentNode == null)
            this.ParentNode = parent;
    }

    public T FindParentOfType<T>() where T : AstNode
    {
        for (var p = this.ParentNode; p != null; p = p.ParentNode)
            if (p is T match)
                return match;
        return null;
    }

    /// <summary>
    /// Results are ordered from the nearest ancestor outward, so a node nested in B inside A gives
    /// [B, A] when both match.
    /// </summary>
    public T[] FindAllParentsOfType<T>() where T : AstNode
    {
        List<T> list = new();
        for (var p = this.ParentNode; p != null; p = p.ParentNode)
            if (p is T match)
                list.Add(match);
        return list.ToArray();
    }

    /// <summary>
    /// At each level T1 is tested before T2, so the nearest ancestor matching either type wins;
    /// null when none does.
    /// </summary>
    public AstNode FindClosestParentOfType<T1, T2>() where T1 : AstNode where T2 : AstNode
    {
        for (var p = this.ParentNode; p != null; p = p.ParentNode)
        {
            if (p is T1 t1) return t1;
            if (p is T2 t2) return t2;
        }
        return null;
    }

    /// <summary>
    /// Ancestors of type TParent are tried nearest first, and the first non-null value from
    /// matchFunc ends the walk; ancestors for which it returns null are passed over.
    /// </summary>
    public TMatch FindMatchInParentWhere<TParent, TMatch>(Func<TParent, TMatch> matchFunc) where TParent : AstNode where TMatch : class
    {
        for (var p = this.ParentNode; p != null; p = p.ParentNode)
        {
            if (p is not TParent t1) continue;
            var match = matchFunc(t1);
            if (match != null)
                return match;
        }
        return null;
    }

    /// <summary>
    /// Recursively collects all child nodes of type T within this AST node.
    /// </summary>
    public IReadOnlyList<T> GetAllChildrenRecursivelyOfType<T>() where T : AstNode
    {
        var v = new CollectAllRecursivelyOfType<T> { Results = new List<T>(16) };
        AcceptChildren(ref v);
        return v.Results;
    }

    /// <summary>
    /// Result stays null when no descendant of type T is found.
    /// </summary>
    public T FirstDescendantOfType<T>() where T : AstNode
    {
        var v = new FindFirstOfType<T>();
        AcceptChildren(ref v);
        return v.Result;
    }

    public bool HasDescendantOfType<T>() where T : AstNode
    {
        var v = new HasDescendantOfType<T>();
        AcceptChildren(ref v);
        return v.Found;
    }
    
    public T FirstDescendantOfTypeWhere<T>(Func<T, bool> predicate) where T : AstNode
    {
        var v = new FindFirstOfTypeWhere<T>
        {
            Predicate = predicate
        };
        AcceptChildren(ref v);
        return v.Result;
    }

    /// <summary>
    /// True only if the predicate accepts some descendant of type T, by reusing the first-match
    /// search.
    /// </summary>
    public bool HasDescendantOfTypeWhere<T>(Func<T, bool> predicate) where T : AstNode
    {
        return this.FirstDescendantOfTypeWhere(predicate) != null;
    }

    internal IReadOnlyList<AstNode> CollectAllChildrenRecursively()
    {
        var v = new CollectAllRecursively { Results = new List<AstNode>(16) };
        AcceptChildren(ref v);
        return v.Results;
    }
    
    public IReadOnlyList<AstNode> GetAllChildrenRecursivelyWhere(Func<AstNode, bool> filter)
    {
        var v = new CollectAllRecursivelyWhere
        {
            Results = new List<AstNode>(16),
            Filter = filter
        };
        AcceptChildren(ref v);
        return v.Results;
    }

    /// <summary>
    /// The walk finishes before the call returns and the pairs come back as a filled list; level is
    /// handed to the visitor as the starting depth, 1 by default.
    /// </summary>
    public IEnumerable<(AstNode Node, int Level)> WalkChildren(int level = 1)
    {
        var v = new WalkChildrenWithLevel
        {
            Results = new List<(AstNode Node, int Level)>(32),
            Level = level
        };

        AcceptChildren(ref v);
        return v.Results;
    }

    /// <summary>
    /// Filters the full recursive collection down to name nodes whose IsResolved is true.
    /// </summary>
    internal IEnumerable<INameNode> GetResolvedNameNodes()
        => this.GetAllChildrenRecursivelyWhere(a => a is INameNode { IsResolved: true }).Cast<INameNode>();
    
    /// <summary>
    /// Empty unless a derived node overrides it.
    /// </summary>
    public virtual string NodeName => string.Empty;
    
    // Shallow clone - creates a new instance of the same type with copied field values
    public virtual AstNode ShallowClone() => (AstNode)this.MemberwiseClone();
}
