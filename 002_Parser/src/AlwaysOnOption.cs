/*
 * One availability group entry (the Groups list of the node in Ast_g.cs); as an availability
 * group option, the value of the one option written.
 */
using Parser.Base;

internal sealed class AlwaysOnOption : AstNode
{
    /// <summary>
    /// Each of the four fields stays null until its property setter runs, and AcceptChildren skips
    /// any that are still null.
    /// </summary>
    private NumericLiteral _failureConditionLevel;
    private NumericLiteral _healthCheckTimeout;
    private NumericLiteral _requiredSynchronizedSecondaries;
    private OnOffOptionNode _dbFailover;

    public AlwaysOnOption(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal NumericLiteral FailureConditionLevel
    {
        get => _failureConditionLevel;
        // Assigning a node also makes this option its parent; assigning null only clears the field
        // and leaves the earlier child's parent link as it was.
        set { _failureConditionLevel = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral HealthCheckTimeout
    {
        get => _healthCheckTimeout;
        set { _healthCheckTimeout = value; value?.SetParentNode(this); }
    }

    [Child]
    internal NumericLiteral RequiredSynchronizedSecondaries
    {
        get => _requiredSynchronizedSecondaries;
        set { _requiredSynchronizedSecondaries = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OnOffOptionNode DbFailover
    {
        get => _dbFailover;
        set { _dbFailover = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// The name comes from nameof, so renaming the class also changes the name this node reports.
    /// </summary>
    public override string NodeName => nameof(AlwaysOnOption);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // Children are visited in declaration order, the three numeric settings before DbFailover,
        // and the base node's children come last.
        if (FailureConditionLevel != null) visitor.Visit(FailureConditionLevel);
        if (HealthCheckTimeout != null) visitor.Visit(HealthCheckTimeout);
        if (RequiredSynchronizedSecondaries != null) visitor.Visit(RequiredSynchronizedSecondaries);
        if (DbFailover != null) visitor.Visit(DbFailover);
        base.AcceptChildren(ref visitor);
    }
}
