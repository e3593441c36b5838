/*
 * Represents a CREATE PROFILE statement whose only child is the profile name, which is linked back
 * and visited before the base children.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>CREATE PROFILE</c> statement.
/// </summary>
/// <remarks><a href="https://docs.oracle.com/en/database/oracle/oracle-database/23/sqlrf/CREATE-PROFILE.html">See Oracle Documentation</a></remarks>
public sealed class CreateProfile(Base.TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? ProfileName
    {
        get;
        // Unlike most children here, this uses set, so the name can be replaced after
        // construction. Each new value is linked to this node again.
        set
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(CreateProfile);

    public override void AcceptChildren<TVisitor>(scoped ref TVisitor visitor)
    {
        if (ProfileName != null)
        {
            visitor.Visit(ProfileName);
        }

        base.AcceptChildren(ref visitor);
    }
}
