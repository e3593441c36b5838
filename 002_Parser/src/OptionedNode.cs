/*
 * A table constraint with its two options: FirstOption holds a CHECK's condition (its Operand),
 * SecondOption a foreign key's columns, referenced table and referenced columns. The Sybase
 * tree holds the same pair in ProcedureStatement (Name, Arguments).
 */
using Parser.Base;

internal sealed class OptionedNode : TableConstraintNode
{
    private FlaggedChildNode _firstOption;
    private ForeignKeyConstraint _secondOption;

    public OptionedNode(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    internal FlaggedChildNode FirstOption
    {
        get => _firstOption;
        set { _firstOption = value; value?.SetParentNode(this); }
    }

    [Child]
    internal ForeignKeyConstraint SecondOption
    {
        get => _secondOption;
        set { _secondOption = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(OptionedNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOption != null)
            visitor.Visit(FirstOption);
        if (SecondOption != null)
            visitor.Visit(SecondOption);
        base.AcceptChildren(ref visitor);
    }
}
