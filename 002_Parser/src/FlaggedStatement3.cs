/*
 * A statement node carrying one boolean flag, set and read through SetFlag and GetFlag, and an
 * optional SimpleName body. The body is its only visited child, visited before the base class
 * children.
 */
using Parser.Base;
using Parser.TSQL.Base.Ast;

internal sealed class FlaggedStatement3 : Statement
{
    private bool _useDefaultValues;
    private SimpleName? _body;

    public FlaggedStatement3(TextRange range) : base(range) { }

    internal bool GetFlag() => _useDefaultValues;
    internal void SetFlag(bool value) { _useDefaultValues = value; }

    [Child]
    internal SimpleName? Body
    {
        get => _body;
        set
        {
            _body = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322536482);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (_body is not null) visitor.Visit(_body);

        base.AcceptChildren(ref visitor);
    }
}
