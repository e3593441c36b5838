/*
 * A table constraint with its options: FirstOption holds a CHECK's condition (its Operand),
 * SecondOption a foreign key's columns, referenced table and referenced columns; a PRIMARY KEY or
 * UNIQUE constraint keeps CLUSTERED in its flag, its index options in ClauseItems, WITH FILLFACTOR
 * in ThirdOption and its ON storage clause in FourthOption. The Sybase
 * tree holds the same pair in ProcedureStatement (Name, Arguments).
 */
using Parser.Base;

internal sealed class OptionedNode : TableConstraintNode
{
    private FlaggedChildNode _firstOption;
    private ForeignKeyConstraint _secondOption;
    private NumericLiteral _thirdOption;
    private RangePairNode _fourthOption;
    private bool _flag;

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

    /// <summary>WITH FILLFACTOR = n of a key constraint.</summary>
    [Child]
    internal NumericLiteral ThirdOption
    {
        get => _thirdOption;
        set { _thirdOption = value; value?.SetParentNode(this); }
    }

    /// <summary>The ON filegroup or partition scheme of a key constraint.</summary>
    [Child]
    internal RangePairNode FourthOption
    {
        get => _fourthOption;
        set { _fourthOption = value; value?.SetParentNode(this); }
    }

    /// <summary>The WITH ( index option, ... ) list of a key constraint.</summary>
    [Child]
    internal OwnedList<IndexDefinition> ClauseItems => field ??= new OwnedList<IndexDefinition>(this);

    /// <summary>True for CLUSTERED, false for NONCLUSTERED (and when neither is written).</summary>
    internal bool GetFlag() => _flag;

    internal void SetFlag(bool value) => _flag = value;

    public override string NodeName => nameof(OptionedNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOption != null)
            visitor.Visit(FirstOption);
        if (SecondOption != null)
            visitor.Visit(SecondOption);
        if (ThirdOption != null)
            visitor.Visit(ThirdOption);
        if (FourthOption != null)
            visitor.Visit(FourthOption);
        foreach (var item in ClauseItems)
            visitor.Visit(item);
        base.AcceptChildren(ref visitor);
    }
}
