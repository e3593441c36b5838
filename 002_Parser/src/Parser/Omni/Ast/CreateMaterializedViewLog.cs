/*
 * Represents a CREATE MATERIALIZED VIEW LOG statement. It holds the target table name, the
 * parallel, partitioning, purge, refresh and WITH clauses, and a list of per-clause items. Each
 * child is linked back to its owner when assigned. CreateMaterializedViewLogClauseItem groups a
 * tablespace, a logging clause and physical attributes into one node; the log owns an array of
 * these items and walks them after its single-valued clauses.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE MATERIALIZED VIEW LOG</c> statement
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-MATERIALIZED-VIEW-LOG.html">See Oracle Documentation</a></remarks>
public sealed class CreateMaterializedViewLog(TextRange textRange) : Statement(textRange)
{
    /// <summary>
    /// The table name to get materialized view log
    /// </summary>
    [Child]
    public FullName? TableName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ParallelClause? ParallelClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TablePartitioningClauses? TablePartitioningClauses
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public MvLogPurgeClause? MvLogPurgeClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ForRefreshClause? ForRefreshClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public MaterializedLogWithClause? WithClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Each non-null item is linked to this log node, and null slots in the array are left
    /// unlinked.
    /// </summary>
    [Child]
    public CreateMaterializedViewLogClauseItem[]? ClauseItems
    {
        get;
        init
        {
            field = value;
            if (value != null)
            {
                foreach (var item in value)
                {
                    item?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(CreateMaterializedViewLog);

    /// <summary>
    /// The table name is visited first, then the five clauses in declaration order, and then the
    /// clause items.
    /// </summary>
    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (TableName != null)
        {
            visitor.Visit(TableName);
        }

        if (ParallelClause is not null)
        {
            visitor.Visit(ParallelClause);
        }

        if (TablePartitioningClauses is not null)
        {
            visitor.Visit(TablePartitioningClauses);
        }

        if (MvLogPurgeClause is not null)
        {
            visitor.Visit(MvLogPurgeClause);
        }

        if (ForRefreshClause is not null)
        {
            visitor.Visit(ForRefreshClause);
        }

        if (WithClause is not null)
        {
            visitor.Visit(WithClause);
        }

        // Clause items are visited in array order after all other children. Null entries are
        // skipped, and an empty array adds nothing.
        if (ClauseItems is not null)
        {
            foreach (var c in ClauseItems)
            {
                if (c is not null)
                {
                    visitor.Visit(c);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}

/// <summary>
/// Holds one grouped entry of the log's clause list. Any of its three parts may be null, so an item
/// can carry just a tablespace, just a logging clause, or any mix of the three.
/// </summary>
public sealed class CreateMaterializedViewLogClauseItem(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? Tablespace
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public LoggingClause? LoggingClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public PhysicalAttributesClause? PhysicalAttributesClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(CreateMaterializedViewLogClauseItem);

    /// <summary>
    /// Visits the tablespace, then the logging clause, then the physical attributes, and finally
    /// the base children, skipping whichever are null.
    /// </summary>
    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (Tablespace is not null)
        {
            visitor.Visit(Tablespace);
        }

        if (LoggingClause is not null)
        {
            visitor.Visit(LoggingClause);
        }

        if (PhysicalAttributesClause is not null)
        {
            visitor.Visit(PhysicalAttributesClause);
        }

        base.AcceptChildren(ref visitor);
    }
}
