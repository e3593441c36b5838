/*
 * Leaf node that records only a password option kind, which is set and read through its Get/Set
 * pair. It has no children and adds nothing to traversal beyond the base node.
 */
using Parser.Base;
using Parser.TSQL.Base;

#nullable enable
internal sealed class PasswordOptionNode : AstNode
{
    private PasswordOptionType optionType;
    public PasswordOptionNode(TextRange a) : base(a)
    {
    }
    internal PasswordOptionType GetOptionType()
    {
        return this.optionType;
    }
    internal void SetOptionType(PasswordOptionType a)
    {
        this.optionType = a;
    }
    public override string NodeName
    {
        get
        {
            return StringResolver.GetString(-322563312);
        }
    }
}
