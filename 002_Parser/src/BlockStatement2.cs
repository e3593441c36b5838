/*
 * T-SQL statement node that holds four optional simple names, a fully qualified name and two
 * lazily created lists: one of simple names and one of PairNode3 entries. Each single child is
 * parented to this node, and each list is owned by it. The display name is a fixed string.
 * AcceptChildren visits First through Fourth, then Name, then every non-null entry of Statements
 * and Handlers, then the base class.
 */
using Parser.Base;
internal sealed class BlockStatement2 : Parser.TSQL.Base.Ast.Statement
{
    private OwnedList<SimpleName> _statements;
    private OwnedList<PairNode3> _handlers;
    private SimpleName _first;
    private SimpleName _second;
    private SimpleName _third;
    private SimpleName _fourth;
    private FullyQualifiedNameNode _name;
    public BlockStatement2(TextRange range) : base(range)
    {
    }
    [Child]
    internal SimpleName First
    {
        get => _first; 
        set
        {
            _first = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Second
    {
        get => _second; 
        set
        {
            _second = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Third
    {
        get => _third; 
        set
        {
            _third = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Fourth
    {
        get => _fourth; 
        set
        {
            _fourth = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode Name
    {
        get => _name; 
        set
        {
            _name = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Both lists are created empty on first read with this node as owner, so reading them never
    /// yields null and adding to them needs no setup.
    /// </summary>
    [Child]
    internal OwnedList<SimpleName> Statements => _statements ??= new(this);
    [Child]
    internal OwnedList<PairNode3> Handlers => _handlers ??= new(this);
    public override string NodeName => "ALTER SECURITY POLICY Structure";
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (First != null)
            visitor.Visit(First);
        if (Second != null)
            visitor.Visit(Second);
        if (Third != null)
            visitor.Visit(Third);
        if (Fourth != null)
            visitor.Visit(Fourth);
        if (Name != null)
            visitor.Visit(Name);
        // Reading Statements and Handlers here creates them if they are absent.
        if (Statements != null)
        {
            foreach (var child in Statements)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        if (Handlers != null)
        {
            foreach (var child in Handlers)
            {
                if (child != null)
                    visitor.Visit(child);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
