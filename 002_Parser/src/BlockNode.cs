/*
 * Holds a simple-name header, a fully qualified footer and a list of fully qualified name entries,
 * and hands them to visitors in a fixed order. A non-null header or footer is made a child of this
 * node when assigned.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class BlockNode : AstNode
{
    #region Children

    private OwnedList<FullyQualifiedNameNode> _entries;
    private SimpleName? _header;
    private FullyQualifiedNameNode? _footer;

    [Child]
    internal SimpleName? Header
    {
        get { return _header; }
        set { _header = value; value?.SetParentNode(this); }
    }

    [Child]
    internal FullyQualifiedNameNode? Footer
    {
        get { return _footer; }
        set { _footer = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<FullyQualifiedNameNode> Entries
    {
        // The list is created on first read, with this node as owner, so the getter never returns
        // null and an untouched node allocates nothing until asked.
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _entries ??= new OwnedList<FullyQualifiedNameNode>(this);
    }

    #endregion

    public BlockNode(TextRange span)
        : base(span)
    {
    }

    public override string NodeName => StringResolver.GetString(-322547327);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Header and footer are visited before the entries, whatever order the parser filled them
        // in, and the base class visits its own children last.
        if (Header != null) visitor.Visit(Header);
        if (Footer != null) visitor.Visit(Footer);
        if (Entries != null) foreach (var child in Entries) if (child != null) visitor.Visit(child);

        base.AcceptChildren(ref visitor);
    }
}
