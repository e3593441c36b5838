/*
 * Statement node for PIPE ROW. The row expression is an optional child, parented on assignment and
 * visited before the base statement traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PipeRow statement.
/// </summary>
public sealed class PipeRow : Statement
{
    /// <inheritdoc />
    public PipeRow(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc cref="Row" />
    [Child]
    public Expression? Row
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PipeRow);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Row is not null) visitor.Visit(Row);

        base.AcceptChildren(ref visitor);
    }
}
