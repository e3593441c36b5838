/*
 * Node pairing a quoted string literal with a simple name under a negation flag. The flag is a
 * plain value read through IsNegated and written through SetNegated, and it is not visited.
 * AcceptChildren visits Left then Right, skipping nulls.
 */
using Parser.Base;

internal sealed class FlaggedPairNode3 : AstNode
{
    /// <summary>
    /// False until SetNegated is called.
    /// </summary>
    private bool myNegated;
    private QuotedStringLiteral myLeft;
    private SimpleName myRight;

    public FlaggedPairNode3(TextRange textRange) : base(textRange)
    {
    }

    internal bool IsNegated() => myNegated;

    internal void SetNegated(bool value) => myNegated = value;

    [Child] internal QuotedStringLiteral Left
    {
        get => myLeft;
        set
        {
            myLeft = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SimpleName Right
    {
        get => myRight;
        set
        {
            myRight = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The display name is looked up at run time from a numeric key rather than held as a literal.
    /// </summary>
    public override string NodeName => StringResolver.GetString(-322547116);

    public override void AcceptChildren<Visitor>(ref Visitor visitor)
    {
        {
            var child = Left;
            if (child is not null) visitor.Visit(child);
        }

        {
            var child = Right;
            if (child is not null) visitor.Visit(child);
        }

        base.AcceptChildren(ref visitor);
    }
} // class FlaggedPairNode3
