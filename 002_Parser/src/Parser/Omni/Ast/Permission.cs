/*
 * Node for a single permission. Type records which permission it is, and an optional column list
 * narrows it to specific columns. Only the columns are children; the type is a value read
 * directly.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents Permission.
/// </summary>
public sealed class Permission : AstNode
{
    /// <summary>
    /// Permission type.
    /// </summary>
    public PermissionType Type { get; init; }

    /// <inheritdoc />
    public Permission(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc />
    [Child]
    public Identifier[]? Columns
    {
        get => field;
        init
        {
            field = value;
            if (value is not null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(Permission);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // A null Columns array means no column list, so the visit then adds nothing beyond the
        // base traversal.
        if (Columns is not null)
        {
            foreach (var item in Columns)
                if (item is not null)
                    visitor.Visit(item);
        }

        base.AcceptChildren(ref visitor);
    }
}
