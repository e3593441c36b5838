/*
 * Statement node for REVOKE. It holds the securable class, the securable itself, an AS principal,
 * an array of permissions and an array of principals. All are parented on assignment. The three
 * bool flags are plain values, so visitors never reach them. AcceptChildren visits the three
 * single children first, then the permissions, then the principals. Null array entries are skipped
 * throughout.
 */
using Parser.Base;
namespace Parser.Omni.Ast;

/// <summary>
/// <c>REVOKE [GRANT OPTION FOR] [ALL [PRIVILEGES]] [permissions [(col,...)]] ON [class ::] securable FROM principals [CASCADE] [AS principal]</c>
/// </summary>
public sealed class Revoke(TextRange textRange) : Statement(textRange)
{
    [Child]
    public Identifier? Class
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public FullName? Securable
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    [Child]
    public Identifier? As
    {
        get;
        init { field = value; value?.SetParentNode(this); }
    }

    /// <summary>
    /// These flags record option keywords as bools. They are set only through initializers and are
    /// not visited.
    /// </summary>
    public bool GrantOption { get; init; }
    public bool All { get; init; }
    public bool Cascade { get; init; }

    [Child]
    public Permission[]? Permissions
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    [Child]
    public FullName[]? Principals
    {
        get;
        init
        {
            field = value;
            if (value is not null)
                foreach (var i in value)
                    i?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(Revoke);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Class != null) visitor.Visit(Class);
        if (Securable != null) visitor.Visit(Securable);
        if (As != null) visitor.Visit(As);
        // Permissions always precede principals. For REVOKE p1, p2 ON s FROM u, a visitor sees s,
        // p1, p2, u, with Class and As first when present.
        if (Permissions is not null)
            foreach (var c in Permissions)
                if (c is not null)
                    visitor.Visit(c);
        if (Principals is not null)
            foreach (var c in Principals)
                if (c is not null)
                    visitor.Visit(c);

        base.AcceptChildren(ref visitor);
    }
}
