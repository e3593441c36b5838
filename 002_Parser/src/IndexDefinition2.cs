/*
 * Describes an index through an owner name, filegroup, partition scheme and compression
 * expressions, plus a list of AssignmentNode2 column items. Each single child takes this node as
 * its parent when set, and the column list is made on first access with this node as its owner.
 * The walk goes Owner, Filegroup, PartitionScheme, Compression, then each non-null column, then
 * the base children.
 */
using System.Runtime.CompilerServices;
using Parser.Base;

internal sealed class IndexDefinition2 : TypedNodeBase
{
    private OwnedList<AssignmentNode2>? _indexColumns;
    private FullyQualifiedNameNode? _owner;
    private SqlExpression? _filegroup;
    private SqlExpression? _partitionScheme;
    private SqlExpression? _compression;

    public IndexDefinition2(TextRange textRange) : base(textRange) { }

    [Child]
    internal FullyQualifiedNameNode? Owner
    {
        get => _owner;
        set
        {
            _owner = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? Filegroup
    {
        get => _filegroup;
        set
        {
            _filegroup = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? PartitionScheme
    {
        get => _partitionScheme;
        set
        {
            _partitionScheme = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression? Compression
    {
        get => _compression;
        set
        {
            _compression = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Because the getter creates the list, callers can add columns without a null check. An index
    /// with no columns still gets an empty list once this property is read, including by the walk.
    /// </summary>
    [Child]
    internal OwnedList<AssignmentNode2> IndexColumns
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _indexColumns ??= new(this);
    }

    public override string NodeName => StringResolver.GetString(-322531643);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Owner != null)
            visitor.Visit(Owner);

        if (Filegroup != null)
            visitor.Visit(Filegroup);

        if (PartitionScheme != null)
            visitor.Visit(PartitionScheme);

        if (Compression != null)
            visitor.Visit(Compression);

        foreach (AssignmentNode2 indexColumn in IndexColumns)
        {
            if (indexColumn != null)
                visitor.Visit(indexColumn);
        }

        base.AcceptChildren(ref visitor);
    }
}
