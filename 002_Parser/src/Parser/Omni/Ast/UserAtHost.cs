/*
 * Node pairing a user with a host, where either side may be held as an identifier or as a string
 * literal. Every setter attaches its non-null value to this node as parent.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class UserAtHost(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier User { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Identifier Host { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public StringLiteral UserLiteral { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public StringLiteral HostLiteral { get=>field; init{field = value; value?.SetParentNode(this);} }

    public override string NodeName { get; } = nameof(UserAtHost).ToUpper();

    /// <summary>
    /// Visits whichever of the four children are present, in the order user, host, user literal,
    /// host literal, skipping nulls, then the base node's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (User is not null)
            visitor.Visit(User);

        if (Host is not null)
            visitor.Visit(Host);

        if (UserLiteral is not null)
            visitor.Visit(UserLiteral);

        if (HostLiteral is not null)
            visitor.Visit(HostLiteral);

        base.AcceptChildren(ref visitor);
    }
}
