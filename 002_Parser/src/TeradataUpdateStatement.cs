/*
 * A Teradata UPDATE statement: the target table with its optional alias, the SET assignments in
 * order, and an optional WHERE. ToOmniUpdate turns it into an Omni Update in the same way that
 * DeleteStatement3 turns a DELETE into an Omni Delete.
 */
using Parser.Base;

internal sealed class TeradataUpdateStatement : Parser.Teradata.Ast.Statement
{
    private AliasDeclaration _table;
    private OwnedList<TeradataAssignment> _assignments;
    private WrappedExpression2 _where;

    public TeradataUpdateStatement(TextRange range) : base(range)
    {
    }

    [Child]
    internal AliasDeclaration Table
    {
        get => _table;
        set
        {
            _table = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<TeradataAssignment> Assignments => _assignments ??= new OwnedList<TeradataAssignment>(this);

    [Child]
    internal WrappedExpression2 Where
    {
        get => _where;
        set
        {
            _where = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Each assignment becomes a column = expression item of the SET clause; a missing target
    /// table can't be converted.
    /// </summary>
    internal Parser.Omni.Ast.Update ToOmniUpdate()
    {
        if (Table?.AliasName == null)
            throw new NotImplementedException("UPDATE without a target table");

        return new Parser.Omni.Ast.Update(TextRange)
        {
            Table = new Parser.Omni.Ast.NameWithDescendants(Table.TextRange)
            {
                Name = Table.AliasName.ToOmniFullName(),
            },
            AliasTableName = Table.AliasValue?.ToOmniIdentifier(),
            SetAssignments = new Parser.Omni.Ast.SetClause(TextRange)
            {
                Items = Assignments.Select(a => new Parser.Omni.Ast.SetClauseItem(a.TextRange)
                {
                    Type = Parser.Omni.SetAssignItemType.ColumnExpression,
                    TargetNames = [new QualifiedNameExpression(a.Target).ToOmniFullName()],
                    Expressions = [a.Value.AsOmniExpression()],
                    OperatorType = Parser.Omni.AssignmentOperatorType.Assignment,
                }).ToArray(),
            },
            Where = Where == null ? null : new Parser.Omni.Ast.WhereClause(Where.TextRange)
            {
                Type = Parser.Omni.WhereType.Expression,
                Expression = Where.Expression.AsOmniExpression(),
            },
        };
    }

    public override string NodeName => nameof(TeradataUpdateStatement);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Table != null)
            visitor.Visit(Table);
        foreach (var item in Assignments)
            if (item != null)
                visitor.Visit(item);
        if (Where != null)
            visitor.Visit(Where);

        base.AcceptChildren(ref visitor);
    }
}
