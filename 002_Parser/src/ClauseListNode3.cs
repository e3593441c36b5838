/*
 * A FILEGROUP clause of a Sybase CREATE/ALTER DATABASE (the ExecuteClauses of ProcedureDefinition2):
 * the filegroup name in TableSource, its file specifications in Clauses, and a flag for the extra
 * keyword the printer writes after the name.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class ClauseListNode3 : AstNode
{
    private SimpleName _tableSource;
    private OwnedList<SizeOptionsNode> _clauses;
    private bool _isDistinctClause;

    public ClauseListNode3(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetIsDistinctClause() => _isDistinctClause;

    internal void SetIsDistinctClause(bool value) => _isDistinctClause = value;

    [Child]
    internal SimpleName TableSource
    {
        get => _tableSource;
        set { _tableSource = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OwnedList<SizeOptionsNode> Clauses => _clauses ??= new OwnedList<SizeOptionsNode>(this);

    public override string NodeName => nameof(ClauseListNode3);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (TableSource != null)
            visitor.Visit(TableSource);
        if (_clauses != null)
            foreach (var clause in _clauses)
                if (clause != null)
                    visitor.Visit(clause);
        base.AcceptChildren(ref visitor);
    }
}
