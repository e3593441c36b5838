/*
 * A T-SQL update statement node holding the target table name, an optional source part typed
 * OnOffOptionNode and a list of AlterSecurityPolicyNode set clauses. Setters reparent assigned
 * nodes to this statement, and the clause list is created and owned on first read.
 */
using Parser.Base;
using System.Runtime.CompilerServices;

internal sealed class UpdateStatement(TextRange range) : Parser.TSQL.Base.Ast.Statement(range)
{
    private OwnedList<AlterSecurityPolicyNode>? _setClauses;
    private FullyQualifiedNameNode? _table;
    private OnOffOptionNode? _source;

    [Parser.Base.Child]
    internal FullyQualifiedNameNode? Table
    {
        get { return _table; }
        set
        {
            _table = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OnOffOptionNode? Source
    {
        get { return _source; }
        set
        {
            _source = value;
            value?.SetParentNode(this);
        }
    }

    [Parser.Base.Child]
    internal OwnedList<AlterSecurityPolicyNode> SetClauses
    {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get { return _setClauses ??= new OwnedList<AlterSecurityPolicyNode>(this); }
    }

    /// <summary>
    /// Uses the literal class name rather than a resolved string.
    /// </summary>
    public override string NodeName => nameof(UpdateStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
            visitor.Visit(Table);

        if (Source != null)
            visitor.Visit(Source);

        // Reading SetClauses here creates the list if it is missing, so visiting a node without
        // clauses leaves an empty owned list behind.
        if (SetClauses != null)
        {
            foreach (var child in SetClauses)
            {
                if (child is not null)
                    visitor.Visit(child);
            }
        }

        base.AcceptChildren(ref visitor);
    }

}
