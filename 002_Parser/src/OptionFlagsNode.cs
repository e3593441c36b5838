/*
 * One parameter of a T-SQL procedure or function declaration: Target is the parameter name,
 * Source its data type and Value the optional "= default". Four flags record the modifiers the
 * parsers read after the type: original (VARYING), nullable (NULL / NOT NULL, unset when neither is
 * written), ignored (OUT / OUTPUT) and clustered (READONLY). The printers, binders and the test
 * parameter builders read these members; the children are visited as name, type, value.
 */
using Parser.Base;

internal sealed class OptionFlagsNode : AstNode
{
    private SimpleName _target;
    private DataTypeReference _source;
    private SqlExpression _value;
    private bool _isOriginal;
    private bool? _isNullable;
    private bool _isIgnored;
    private bool _isClustered;

    public OptionFlagsNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal SimpleName Target
    {
        get => _target;
        set { _target = value; value?.SetParentNode(this); }
    }

    [Child]
    internal DataTypeReference Source
    {
        get => _source;
        set { _source = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SqlExpression Value
    {
        get => _value;
        set { _value = value; value?.SetParentNode(this); }
    }

    internal bool GetIsOriginal() => _isOriginal;

    internal void SetIsOriginal(bool value) => _isOriginal = value;

    internal bool? GetIsNullable() => _isNullable;

    internal void SetIsNullable(bool? value) => _isNullable = value;

    internal bool GetIsIgnored() => _isIgnored;

    internal void SetIsIgnored(bool value) => _isIgnored = value;

    internal bool GetIsClustered() => _isClustered;

    internal void SetIsClustered(bool value) => _isClustered = value;

    public override string NodeName => nameof(OptionFlagsNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target != null)
            visitor.Visit(Target);
        if (Source != null)
            visitor.Visit(Source);
        if (Value != null)
            visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}
