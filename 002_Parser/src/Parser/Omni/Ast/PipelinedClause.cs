/*
 * Node for a pipelined clause that may name an implementation type, an implementation package,
 * both or neither, each as a full name parented to this node.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Represents PipelinedClause.
/// </summary>
public class PipelinedClause : AstNode
{
    /// <inheritdoc />
    public PipelinedClause(TextRange textRange)
        : base(textRange)
    {
    }

    /// <inheritdoc cref="ImplementationType" />
    [Child]
    public FullName? ImplementationType
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc cref="ImplementationPackage" />
    [Child]
    public FullName? ImplementationPackage
    {
        get => field;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <inheritdoc />
    public override string NodeName => nameof(PipelinedClause);

    /// <inheritdoc />
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The type name is visited before the package name, and the code does not require either
        // to be present.
        if (ImplementationType is not null) visitor.Visit(ImplementationType);
        if (ImplementationPackage is not null) visitor.Visit(ImplementationPackage);

        base.AcceptChildren(ref visitor);
    }
}
