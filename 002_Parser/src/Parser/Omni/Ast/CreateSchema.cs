/*
 * Represents a CREATE SCHEMA statement holding a schema name and an optional owner name, each
 * linked back to this node.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE SCHEMA</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-SCHEMA.html">See Oracle Documentation</a></remarks>
public sealed class CreateSchema(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? SchemaName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? OwnerName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(CreateSchema);

    /// <summary>
    /// The schema name is visited first, then the owner name, with null entries skipped and base
    /// children last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (SchemaName is not null)
        {
            visitor.Visit(SchemaName);
        }

        if (OwnerName is not null)
        {
            visitor.Visit(OwnerName);
        }

        base.AcceptChildren(ref visitor);
    }
}
