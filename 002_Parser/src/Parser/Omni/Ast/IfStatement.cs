/*
 * Represents an IF statement with its condition, the THEN statements, any ELSIF branches and the
 * ELSE statements. The condition and both statement lists link their nodes back to this statement
 * on init. AcceptChildren walks the parts in source order: condition, THEN statements, each ELSIF
 * clause, ELSE statements, then the base children.
 */
namespace Parser.Omni.Ast;

/// <summary>
/// Flow control IF..THEN..ELSE statement.
/// </summary>
public sealed class IfStatement : Statement
{
    /// <summary>
    /// The ELSIF array starts empty, so ElseIfClauses returns an empty array rather than null when
    /// it is never set.
    /// </summary>
    private readonly ElseIfClause[] _elseIfClauses = [];

    public IfStatement(TextRange textRange)
        : base(textRange)
    {
    }

    [Child]
    public Expression? Condition
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Statement[]? Statements
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public ElseIfClause[] ElseIfClauses
    {
        get => _elseIfClauses;
        init
        {
            _elseIfClauses = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    [Child]
    public Statement[]? ElseStatements
    {
        get;
        init
        {
            field = value;
            if (value is not null)
            {
                foreach (var item in value)
                    item?.SetParentNode(this);
            }
        }
    }

    public override string NodeName => nameof(IfStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Condition is not null) visitor.Visit(Condition);
        
        if (Statements is not null)
        {
            foreach (var node in Statements)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        // This null test covers an explicit null passed to init; the default empty array simply
        // visits nothing.
        if (ElseIfClauses is not null)
        {
            foreach (var node in ElseIfClauses)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        if (ElseStatements is not null)
        {
            foreach (var node in ElseStatements)
            {
                if (node is not null) visitor.Visit(node);
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
