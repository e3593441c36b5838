/*
 * Records a storage format kind and up to three optional name children: Filegroup, PartitionScheme
 * and TextImageFilegroup. Setting a child makes this clause its parent. The walk visits the three
 * children in that order, skipping any that are null, and then the base children.
 */
using Parser.Base;
using Parser.Teradata;

internal sealed class StorageFormatClause : AstNode
{
    private StorageFormat _storageFormat;
    private QualifiedNameExpression? _filegroup;
    private IdentifierNode? _partitionScheme;
    private QualifiedNameExpression? _textImageFilegroup;

    public StorageFormatClause(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// The storage format is a plain value, not a child, so visitors reach it only through this
    /// getter.
    /// </summary>
    internal StorageFormat GetStorageFormat() => _storageFormat;
    internal void SetStorageFormat(StorageFormat value) => _storageFormat = value;

    [Child]
    internal QualifiedNameExpression? Filegroup
    {
        get => _filegroup;
        set
        {
            _filegroup = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode? PartitionScheme
    {
        get => _partitionScheme;
        set
        {
            _partitionScheme = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QualifiedNameExpression? TextImageFilegroup
    {
        get => _textImageFilegroup;
        set
        {
            _textImageFilegroup = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322622570);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Filegroup != null)
            visitor.Visit(Filegroup);

        if (PartitionScheme != null)
            visitor.Visit(PartitionScheme);

        if (TextImageFilegroup != null)
            visitor.Visit(TextImageFilegroup);

        base.AcceptChildren(ref visitor);
    }
}
