/*
 * Represents a parsed CREATE MATERIALIZED VIEW statement as a tree node. Each clause is held in
 * its own optional property, and setting it links that child back to this node. AcceptChildren
 * then hands the present children to a visitor in a fixed order. The three Enablement options are
 * plain values rather than child nodes, so they are never linked or visited. Any property left
 * unset stays null and is skipped during the walk.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE MATERIALIZED VIEW</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-MATERIALIZED-VIEW.html">See Oracle Documentation</a></remarks>
public sealed class CreateMaterializedView(TextRange textRange) : Statement(textRange)
{
    /// <summary>
    /// The name of the materialized view.
    /// </summary>
    [Child]
    public FullName? TableName
    {
        get;
        // Because this is an init accessor, the child can only be assigned while the object is
        // being initialized. The parent link set here therefore cannot be left pointing at a
        // replaced value later. A null value is stored without linking anything.
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The name of the tablespace the statement works with.
    /// </summary>
    [Child]
    public Identifier? TablespaceName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Gets the ON QUERY COMPUTATION option value.
    /// </summary>
    public Enablement OnQueryComputation { get; init; }

    /// <summary>
    /// Gets the QUERY REWRITE option value.
    /// </summary>
    public Enablement QueryRewrite { get; init; }

    /// <summary>
    /// Gets the CONCURRENT REFRESH option value.
    /// </summary>
    public Enablement ConcurrentRefresh { get; init; }

    /// <summary>
    /// The <c>AS</c> section.
    /// </summary>
    [Child]
    public Subquery? Query
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public FullName? Of
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Collation name
    /// </summary>
    [Child]
    public Identifier? CollationName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public PhysicalProperties? PhysicalProperties
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public MaterializedViewProps? MaterializedViewProps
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

    [Child]
    public CreateMVRefresh? Refresh
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public EvaluationEditionClause? EvaluationEditionClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public UnusableEditionsClause? UnusableEditionsClause
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public CreateMaterializedViewColumn[]? Columns
    {
        get;
        init
        {
            field = value;
            // A null array is stored without any work. Otherwise every non-null element gets this
            // node as its parent and null entries are passed over, so an array such as [a, null,
            // b] links only a and b.
            if (value != null)
            {
                foreach (var item in value)
                {
                    item?.SetParentNode(this);
                }
            }
        }
    }

    public override string NodeName => nameof(CreateMaterializedView);

    /// <summary>
    /// Visit order follows this method, not property declaration order or position in the SQL text.
    /// Any visitor that depends on sequence sees TableName, TablespaceName, Query, Of,
    /// CollationName, the clause nodes, and then the columns. Reordering these blocks changes what
    /// every visitor observes.
    /// </summary>
    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (TableName is not null)
        {
            visitor.Visit(TableName);
        }

        if (TablespaceName is not null)
        {
            visitor.Visit(TablespaceName);
        }

        if (Query is not null)
        {
            visitor.Visit(Query);
        }

        if (Of is not null)
        {
            visitor.Visit(Of);
        }

        if (CollationName is not null)
        {
            visitor.Visit(CollationName);
        }

        if (PhysicalProperties is not null)
        {
            visitor.Visit(PhysicalProperties);
        }

        if (MaterializedViewProps is not null)
        {
            visitor.Visit(MaterializedViewProps);
        }

        if (PhysicalAttributesClause is not null)
        {
            visitor.Visit(PhysicalAttributesClause);
        }

        if (Refresh is not null)
        {
            visitor.Visit(Refresh);
        }

        if (EvaluationEditionClause is not null)
        {
            visitor.Visit(EvaluationEditionClause);
        }

        if (UnusableEditionsClause is not null)
        {
            visitor.Visit(UnusableEditionsClause);
        }

        // Columns come after every single-valued child. Null entries are skipped, and an empty
        // array produces no visits.
        if (Columns is not null)
        {
            foreach (var c in Columns)
            {
                if (c is not null)
                {
                    visitor.Visit(c);
                }
            }
        }

        // The base class's children are visited only after all of this node's own children.
        base.AcceptChildren(ref visitor);
    }
}
