/*
 * Represents one column entry of a materialized view definition. It holds an optional name, a
 * scoped table reference constraint and an encryption spec, each linked back to this node and
 * visited in that order.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// Materialized view column.
/// </summary>
public sealed class CreateMaterializedViewColumn(TextRange textRange) : AstNode(textRange)
{
    [Child]
    public Identifier? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ScopedTableRefConstraint? Constraint
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Encrypt is a plain flag and is not linked or visited. Nothing in this class ties it to
    /// EncryptionSpec, so Encrypt can be true while EncryptionSpec is null, and the reverse.
    /// </summary>
    public bool Encrypt { get; init; }

    [Child]
    public EncryptionSpec? EncryptionSpec
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(CreateMaterializedViewColumn);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        if (Constraint is not null)
        {
            visitor.Visit(Constraint);
        }

        if (EncryptionSpec is not null)
        {
            visitor.Visit(EncryptionSpec);
        }

        base.AcceptChildren(ref visitor);
    }
}
