/*
 * Holds one resumable index option: a kind value kept as plain state, plus up to three optional
 * child nodes (a numeric literal, an abort-after-wait statement and an expression). Each setter
 * links its child back to this node. AcceptChildren visits Options, Name and Body in that order,
 * then the base children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ResumableIndexOptionNode(TextRange range) : AstNode(range)
{
    /// <summary>
    /// This is not a child node. It is written only through SetResumableOption and is never
    /// visited.
    /// </summary>
    private ResumableIndexOptionType resumableOption;
    private NumericLiteral options;
    private AbortAfterWaitStatement name;
    private SqlExpression body;

    [Child]
    internal NumericLiteral Options {
        get {
            return options;
        }
        set {
            options = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal AbortAfterWaitStatement Name {
        get {
            return name;
        }
        set {
            name = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SqlExpression Body {
        get {
            return body;
        }
        set {
            body = value;
            value?.SetParentNode(this);
        }
    }

    internal ResumableIndexOptionType GetResumableOption() {
        return resumableOption;
    }

    internal void SetResumableOption(ResumableIndexOptionType value)
    {
        resumableOption = value;
    }

    public override string NodeName => StringResolver.GetString(-322562893);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Options is not null) {
            visitor.Visit(Options);
        }

        if (Name is not null) {
            visitor.Visit(Name);
        }

        if (Body is not null) {
            visitor.Visit(Body);
        }
        // Base children come after this node's own slots, so a visitor sees the option parts
        // first.
        base.AcceptChildren(ref visitor);
    }
}
