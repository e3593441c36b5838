/*
 * Option node made of a name, Target, and four optional quoted strings: Value, Alias, Condition
 * and Fallback. Each setter parents the assigned node to this option. AcceptChildren visits
 * whichever of the five are present, in declaration order and skipping nulls, before handing over
 * to the base class.
 */
#pragma warning disable nullable

internal sealed class ExternalFileOption : global::Parser.Base.AstNode
{
    private global::SimpleName _target;
    private global::QuotedStringLiteral _value;
    private global::QuotedStringLiteral _alias;
    private global::QuotedStringLiteral _condition;
    private global::QuotedStringLiteral _fallback;

    public ExternalFileOption(global::Parser.Base.TextRange textRange) : base(textRange) { }

    [global::Parser.Base.Child]
    internal global::SimpleName Target
    {
        get => _target;
        // The same pattern holds for every setter here: the field takes the new node, null
        // included, and only a non-null node gets its parent set.
        set { _target = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QuotedStringLiteral Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QuotedStringLiteral Alias
    {
        get => _alias;
        set { _alias = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QuotedStringLiteral Condition
    {
        get => _condition;
        set { _condition = value; value?.SetParentNode(this); }
    }

    [global::Parser.Base.Child]
    internal global::QuotedStringLiteral Fallback
    {
        get => _fallback;
        set { _fallback = value; value?.SetParentNode(this); }
    }

    public override string NodeName => global::StringResolver.GetString(-322558662);

    /// <summary>
    /// Visit order is fixed, so a visitor that collects children sees Target first and Fallback
    /// last.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Value != null)
            visitor.Visit(Value);
        if (Alias != null)
            visitor.Visit(Alias);
        if (Condition != null)
            visitor.Visit(Condition);
        if (Fallback != null)
            visitor.Visit(Fallback);
        base.AcceptChildren(ref visitor);
    }
}
