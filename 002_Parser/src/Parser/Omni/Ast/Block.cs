/*
 * Stores a statement block: an optional declare section, the main statements, catch statements and
 * an exception handler, each linked back to the block when set. The constructor does not set
 * required members, so all four must appear in the object initializer, even when null.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

/// <summary>
/// Представляет блок операторов.
/// </summary>
public sealed class Block : LabelableStatement
{
    private DeclareSection? _declare;
    private Statement[] _statements;
    private Statement[]? _catchStatements;
    private ExceptionHandler? _exceptionHandler;

    /// <summary>
    /// Секция объявления локальных переменных.
    /// </summary>
    [Child]
    public required DeclareSection? Declare
    {
        get => _declare;
        init
        {
            _declare = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Список операторов в теле процедуры или функции.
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
                // Null entries are kept in the array but get no parent link and are skipped during
                // traversal.
                foreach (var statement in value)
                {
                    statement?.SetParentNode(this);
                }
            }
        }
    }

    /// <summary>
    /// Список операторов в секции обработки исключений.
    /// </summary>
    [Child]
    public required Statement[]? CatchStatements
    {
        get => _catchStatements;
        init
        {
            _catchStatements = value;
            if (value != null)
            {
                // Catch statements get the block itself as parent, not the exception handler.
                foreach (var statement in value)
                {
                    statement?.SetParentNode(this);
                }
            }
        }
    }

    /// <summary>
    /// Секция обработки исключений.
    /// </summary>
    [Child]
    public required ExceptionHandler? ExceptionHandler
    {
        get => _exceptionHandler;
        init
        {
            _exceptionHandler = value;
            value?.SetParentNode(this);
        }
    }

    public Block(TextRange textRange)
        : base(textRange)
    {
    }

    public override string NodeName => "блок";

    /// <summary>
    /// The visiting order differs from the declaration order: declarations, then the exception
    /// handler, then the main statements, then the catch statements, so a visitor meets the handler
    /// before any statement.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Declare != null)
        {
            visitor.Visit(Declare);
        }
        if (ExceptionHandler != null)
        {
            visitor.Visit(ExceptionHandler);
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
        if (CatchStatements != null)
        {
            foreach (var statement in CatchStatements)
            {
                if (statement != null)
                {
                    visitor.Visit(statement);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
