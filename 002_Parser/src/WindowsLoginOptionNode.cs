/*
 * Tree node for one login option: an option-type enum kept as a plain field and up to two
 * SimpleName children. The visitor walks PrimaryOption and then SecondaryOption when they are set.
 * The enum is reachable only through GetOptionType and SetOptionType.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class WindowsLoginOptionNode : AstNode
{
    private CreateLoginWindowsOptionType _createLoginWindowsOptionType;
    private SimpleName? _primaryOption;
    private SimpleName? _secondaryOption;

    public WindowsLoginOptionNode(TextRange range) : base(range)
    {
    }

    internal CreateLoginWindowsOptionType GetOptionType()
    {
        return _createLoginWindowsOptionType;
    }

    internal void SetOptionType(CreateLoginWindowsOptionType value)
    {
        _createLoginWindowsOptionType = value;
    }

    [Child]
    internal SimpleName? PrimaryOption
    {
        get => _primaryOption;
        // Setting a child makes this node its parent; SecondaryOption works the same way, and null
        // simply empties the slot.
        set { _primaryOption = value; value?.SetParentNode(this); }
    }

    [Child]
    internal SimpleName? SecondaryOption
    {
        get => _secondaryOption;
        set { _secondaryOption = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Login Default Option Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PrimaryOption != null)
        {
            visitor.Visit(PrimaryOption);
        }

        if (SecondaryOption != null)
        {
            visitor.Visit(SecondaryOption);
        }

        base.AcceptChildren(ref visitor);
    }
}
