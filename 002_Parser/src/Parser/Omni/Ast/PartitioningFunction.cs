/*
 * Abstract base for function expressions that may carry an OVER clause; subclasses inherit both
 * the Over child and its traversal.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents OVER('over_clause') clause.
/// </summary>
public abstract class PartitioningFunction : Expression
{
    /// <inheritdoc />
    protected PartitioningFunction(TextRange textRange)
        : base(textRange)
    {
    }

    /// <summary>
    /// OVER() clause
    /// </summary>
    [Child]
    public OverClause? Over
    {
        get => field;
        // Unlike most nodes here, Over has a set accessor, so the clause can be attached after
        // construction, and each assignment parents the new clause to this node.
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Over is not null) visitor.Visit(Over);

        base.AcceptChildren(ref visitor);
    }
}
