/*
 * Represents a CREATE ROLE statement holding the role name and an optional authorization name.
 * Both are linked back to this node when assigned.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE ROLE</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-ROLE.html">See Oracle Documentation</a></remarks>
public sealed class CreateRole(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? Name
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public Identifier? AuthorizationName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(CreateRole);

    /// <summary>
    /// The role name is always visited before the authorization name when both are present, and
    /// either may be missing.
    /// </summary>
    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (Name is not null)
        {
            visitor.Visit(Name);
        }

        if (AuthorizationName is not null)
        {
            visitor.Visit(AuthorizationName);
        }

        base.AcceptChildren(ref visitor);
    }
}
