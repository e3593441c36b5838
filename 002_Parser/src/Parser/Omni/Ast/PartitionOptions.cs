/*
 * Node for up to four identifiers that place a table: a partition scheme, a partition column, a
 * file group and a text/image file group. Every one is optional and init-only, and each is
 * parented to this node when assigned.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PartitionOptions.
/// </summary>
public sealed class PartitionOptions : AstNode
{
    /// <inheritdoc />
    public PartitionOptions(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// ident
    /// </summary>
    [Child]
    public Identifier? PartitionScheme
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// ident
    /// </summary>
    [Child]
    public Identifier? PartitionColumn
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// ident
    /// </summary>
    [Child]
    public Identifier? FileGroup
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// ident
    /// </summary>
    [Child]
    public Identifier? TextImageFileGroup
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PartitionOptions);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Traversal order is fixed as scheme, column, file group, then text/image file group, and
        // a visitor that collects names in sequence relies on it. Null slots are skipped, so a
        // node with all four unset visits nothing of its own.
        if (PartitionScheme is not null) visitor.Visit(PartitionScheme);
        if (PartitionColumn is not null) visitor.Visit(PartitionColumn);
        if (FileGroup is not null) visitor.Visit(FileGroup);
        if (TextImageFileGroup is not null) visitor.Visit(TextImageFileGroup);

        base.AcceptChildren(ref visitor);
    }
}
