/*
 * Pairs a QualifiedName2 child with an enabled flag. The setter makes this node the value's
 * parent, and AcceptChildren visits it if set. The flag is a plain field, reached through
 * GetIsEnabled and SetIsEnabled, and is not visited.
 */
using Parser.Base;

internal sealed class EnabledFlagNode : AstNode
{
    [Child]
    internal QualifiedName2 Value
    {
        get => flagValue;
        set
        {
            flagValue = value;
            value?.SetParentNode(this);
        }
    }
    
    private QualifiedName2 flagValue;

    private bool isEnabled;

    public EnabledFlagNode(TextRange range)
        : base(range)
    {
    }

    internal bool GetIsEnabled()
    {
        return isEnabled;
    }

    internal void SetIsEnabled(bool value)
    {
        isEnabled = value;
    }

    public override string NodeName => StringResolver.GetString(-322516125);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Value != null)
            visitor.Visit(Value);
        base.AcceptChildren(ref visitor);
    }
}
