/*
 * One branch of a CASE: an optional Expression and the Statements run for it. Both are set in an
 * initializer and linked back to this item; the constructor counts as setting required members, so
 * either may be omitted and left null.
 */
using System.Diagnostics.CodeAnalysis;
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Элемент, используемый в CASE в качестве оюласти выполнения.
/// </summary>
public sealed class CaseItem : AstNode
{
    private Expression? _expression;
    private Statement[] _statements;

    /// <summary>
    /// Using as a when-expression.
    /// </summary>
    [Child]
    public required Expression? Expression
    {
        get => _expression;
        init
        {
            _expression = value;
            value?.SetParentNode(this);
        }
    }
    /// <summary>
    /// Statements that need to be executed.
    /// </summary>
    [Child]
    public required Statement[] Statements
    {
        get => _statements;
        init
        {
            _statements = value;
            if (value != null)
            {
                // Null entries in the array are kept but neither linked nor visited.
                foreach (var statement in value)
                {
                    statement?.SetParentNode(this);
                }
            }
        }
    }

    [SetsRequiredMembers]
    public CaseItem(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "элемент_области_выполнения_блока_CASE";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The when-expression is visited before the statements, so a visitor meets the branch
        // condition first.
        if (Expression != null)
        {
            visitor.Visit(Expression);
        }
        if (Statements != null)
        {
            foreach (var statement in Statements)
            {
                if (statement != null)
                {
                    visitor.Visit(statement);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
