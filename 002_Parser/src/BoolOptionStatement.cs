/*
 * Statement node holding an option name and a quoted string value, both optional children, plus a
 * WithOverride flag. The setters make this statement the parent of the assigned node.
 * AcceptChildren visits Option and then Value, skipping unset ones, then the base class children;
 * WithOverride is a plain value and is not visited.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class BoolOptionStatement : Statement
{
    private SimpleName? _option;
    private QuotedStringLiteral? _value;

    public BoolOptionStatement(TextRange textRange)
        : base(textRange)
    {
    }

    internal bool WithOverride { get; set; }

    [Child]
    internal SimpleName? Option
    {
        get => _option;
        set
        {
            _option = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? Value
    {
        get => _value;
        set
        {
            _value = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322532375);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Option is not null)
        {
            visitor.Visit(Option);
        }

        if (Value is not null)
        {
            visitor.Visit(Value);
        }

        base.AcceptChildren(ref visitor);
    }
}
