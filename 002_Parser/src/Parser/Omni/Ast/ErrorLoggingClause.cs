/*
 * Error-logging subclause with an Into target, a Simple expression, a limit expression and an
 * Unlimited flag. The three expressions are linked to this clause when initialized. They are
 * visited in the order Into, Simple, LimitInt, skipping nulls, before the base subclause's
 * children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ErrorLoggingClause : Subclause
{
    private readonly bool _unlimited;
    private Expression _into;
    private Expression _limitInt;
    private Expression _simple;

    public ErrorLoggingClause(TextRange textRange) : base(textRange)
    {
    }

    /// <summary>
    /// Unlimited and LimitInt are stored separately, so both can be set or both can be absent;
    /// consumers must decide which one applies.
    /// </summary>
    public bool Unlimited
    {
        get => _unlimited;
        init => _unlimited = value;
    }

    [Child]
    public Expression Into
    {
        get => _into;
        init
        {
            _into = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression Simple
    {
        get => _simple;
        init
        {
            _simple = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Expression LimitInt
    {
        get => _limitInt;
        init
        {
            _limitInt = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(ErrorLoggingClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Into != null) visitor.Visit(Into);
        if (Simple != null) visitor.Visit(Simple);
        if (LimitInt != null) visitor.Visit(LimitInt);
        base.AcceptChildren(ref visitor);
    }
}
