/*
 * Represents a CREATE MATERIALIZED ZONEMAP statement. It holds the zonemap name, a Type value, the
 * object it is on, an optional query block, attributes, a refresh clause, and two identifier
 * lists. Every child node is linked back to this node at initialization. AcceptChildren walks the
 * single children first and then the two lists.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE MATERIALIZED ZONEMAP</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-MATERIALIZED-ZONEMAP.html">See Oracle Documentation</a></remarks>
public sealed class CreateMaterializedZonemap(TextRange textRange) : Statement(textRange)
{
    [Child]
    public FullName? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// Type is a plain value rather than a child node, so visitors never reach it through
    /// AcceptChildren.
    /// </summary>
    public CreateMaterializedZonemapType Type { get; init; }

    [Child]
    public FullName? OnObject
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public QueryBlock? Query
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ZonemapAttributes? Attributes
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public ZonemapRefreshClause? Refresh
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// ObjectColumns and QueryColumnsAliases both hold Identifier nodes. A visitor can tell them
    /// apart only by the order in which they are visited or by which property owns them.
    /// </summary>
    [Child]
    public Identifier[]? ObjectColumns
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

    [Child]
    public Identifier[]? QueryColumnsAliases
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

    public override string NodeName => nameof(CreateMaterializedZonemap);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        if (OnObject is not null)
        {
            visitor.Visit(OnObject);
        }

        if (Query is not null)
        {
            visitor.Visit(Query);
        }

        if (Attributes is not null)
        {
            visitor.Visit(Attributes);
        }

        if (Refresh is not null)
        {
            visitor.Visit(Refresh);
        }

        // All of ObjectColumns is visited before any alias. With two object columns and one alias,
        // a visitor sees the two columns and then the alias, and null entries are skipped in both
        // lists.
        if (ObjectColumns is not null)
        {
            foreach (var c in ObjectColumns)
            {
                if (c is not null)
                {
                    visitor.Visit(c);
                }
            }
        }

        if (QueryColumnsAliases is not null)
        {
            foreach (var c in QueryColumnsAliases)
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
