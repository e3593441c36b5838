/*
 * A T-SQL BEGIN ... END block: Statements holds the inner statements in order. The parsers fill
 * it, the printers write it between BEGIN and END, the binders bind its statements and the Omni
 * converter maps it to and from a Block.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Statement = Parser.TSQL.Base.Ast.Statement;

internal sealed class StatementBlock3 : Statement
{
    private OwnedList<Statement> _statements;

    public StatementBlock3(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal OwnedList<Statement> Statements
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => _statements ??= new OwnedList<Statement>(this);
    }

    /// <summary>A block built in code, with an empty range, holding the given statements.</summary>
    internal static StatementBlock3 FromStatements(IEnumerable<Statement> statements)
    {
        var block = new StatementBlock3(TextRange.Empty);
        block.Statements.AddRange(statements);
        return block;
    }

    public override string NodeName => nameof(StatementBlock3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_statements != null)
        {
            foreach (var statement in _statements)
            {
                if (statement != null)
                    visitor.Visit(statement);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
