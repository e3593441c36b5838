/*
 * Holds five string-literal settings: Password, ProviderName, ProviderString, UserId and
 * DataSource. Each is set once through an object initializer and linked to this node if non-null.
 * They are visited in that order, followed by the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class OpenRowset : AstNode
{
    /// <summary>
    /// Only the text range is taken here. Every setting arrives through an init accessor, so any of
    /// them may stay null.
    /// </summary>
    public OpenRowset(TextRange range) : base(range) {}

    private StringLiteral password;

    private StringLiteral providerName;

    private StringLiteral providerString;

    private StringLiteral userId;

    private StringLiteral dataSource;

    [Child]
    public StringLiteral Password
    {
        get => password;
        init
        {
            password = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral ProviderName
    {
        get => providerName;
        init
        {
            providerName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral ProviderString
    {
        get => providerString;
        init
        {
            providerString = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral UserId
    {
        get => userId;
        init
        {
            userId = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public StringLiteral DataSource
    {
        get => dataSource;
        init
        {
            dataSource = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(OpenRowset);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        // The visit order follows the property order in the class, not the order of the settings
        // in the source text. A missing setting is skipped.
        if (Password != null)
            visitor.Visit(Password);
        if (ProviderName != null)
            visitor.Visit(ProviderName);
        if (ProviderString != null)
            visitor.Visit(ProviderString);
        if (UserId != null)
            visitor.Visit(UserId);
        if (DataSource != null)
            visitor.Visit(DataSource);
        base.AcceptChildren(ref visitor);
    }
}
