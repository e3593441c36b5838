/*
 * Collects up to six optional parts: out-of-line and inline constraints, their ref variants,
 * supplemental logging properties and a default expression. Each is set once and linked to this
 * node. Nothing here forces only one of them to be filled, and every non-null part is visited.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ObjectProperties : AstNode
{
    /// <summary>
    /// Each field stays null until its init accessor runs. A null part is neither linked nor
    /// visited.
    /// </summary>
    private OutOfLineConstraint outOfLineConstraint;
    private OutOfLineRefConstraint outOfLineRefConstraint;
    private SupplementalLoggingProps supplementalLoggingProps;
    private Expression defaultExpression;
    private InlineConstraint inlineConstraint;
    private InlineRefConstraint inlineRefConstraint;

    public ObjectProperties(TextRange textRange) : base(textRange) { }

    [Child]
    public OutOfLineConstraint OutOfLineConstraint
    {
        get => outOfLineConstraint;
        init
        {
            outOfLineConstraint = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public OutOfLineRefConstraint OutOfLineRefConstraint
    {
        get => outOfLineRefConstraint;
        init
        {
            outOfLineRefConstraint = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public SupplementalLoggingProps SupplementalLoggingProps
    {
        get => supplementalLoggingProps;
        init
        {
            supplementalLoggingProps = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression DefaultExpression
    {
        get => defaultExpression;
        // The default is a general Expression, so any expression subtype can sit here; it is
        // linked just like the constraint nodes.
        init
        {
            defaultExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public InlineConstraint InlineConstraint
    {
        get => inlineConstraint;
        init
        {
            inlineConstraint = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public InlineRefConstraint InlineRefConstraint
    {
        get => inlineRefConstraint;
        init
        {
            inlineRefConstraint = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ObjectProperties);

    /// <summary>
    /// Visits parts in declaration order: out-of-line, out-of-line ref, logging, default, inline,
    /// inline ref, then the base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (OutOfLineConstraint != null)
            visitor.Visit(OutOfLineConstraint);
        if (OutOfLineRefConstraint != null)
            visitor.Visit(OutOfLineRefConstraint);
        if (SupplementalLoggingProps != null)
            visitor.Visit(SupplementalLoggingProps);
        if (DefaultExpression != null)
            visitor.Visit(DefaultExpression);
        if (InlineConstraint != null)
            visitor.Visit(InlineConstraint);
        if (InlineRefConstraint != null)
            visitor.Visit(InlineRefConstraint);
        base.AcceptChildren(ref visitor);
    }
}
