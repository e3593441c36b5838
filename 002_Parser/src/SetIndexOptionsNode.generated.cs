/*
 * Holds a T-SQL index-option setting made of an option kind stored as a plain value, a numeric
 * target, and up to five on/off option children. Each child setter records this node as the
 * parent. Visitors walk the target and then the five options in order, skipping unset ones, before
 * the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class SetIndexOptionsNode : AstNode
{
    /// <summary>
    /// This is a plain enum value rather than a child node, so visitors never see it; it is read
    /// and written only through the Get/Set pair.
    /// </summary>
    private SetIndexOptionType optionType;
    private NumericLiteral indexTarget;
    private OnOffOptionNode firstOption;
    private OnOffOptionNode secondOption;
    private OnOffOptionNode thirdOption;
    private OnOffOptionNode fourthOption;
    private OnOffOptionNode fifthOption;

    public SetIndexOptionsNode(TextRange textRange) : base(textRange)
    {
    }

    internal SetIndexOptionType GetOptionType() => this.optionType;

    internal void SetOptionType(SetIndexOptionType value) => this.optionType = value;

    [Child] internal NumericLiteral IndexTarget 
    {
        get => this.indexTarget;
        set
        {
            // Only the incoming node is reparented, and the node held before keeps its parent
            // link; assigning null just clears the field.
            this.indexTarget = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OnOffOptionNode FirstOption 
    {
        get => this.firstOption;
        set
        {
            this.firstOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OnOffOptionNode SecondOption 
    {
        get => this.secondOption;
        set
        {
            this.secondOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OnOffOptionNode ThirdOption 
    {
        get => this.thirdOption;
        set
        {
            this.thirdOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OnOffOptionNode FourthOption 
    {
        get => this.fourthOption;
        set
        {
            this.fourthOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal OnOffOptionNode FifthOption 
    {
        get => this.fifthOption;
        set
        {
            this.fifthOption = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322562084);

    /// <summary>
    /// Visit order follows the field order, from IndexTarget to FifthOption, so a node with only
    /// FirstOption and ThirdOption set gives exactly those two visits.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (IndexTarget != null)
            visitor.Visit(IndexTarget);
        if (FirstOption != null)
            visitor.Visit(FirstOption);
        if (SecondOption != null)
            visitor.Visit(SecondOption);
        if (ThirdOption != null)
            visitor.Visit(ThirdOption);
        if (FourthOption != null)
            visitor.Visit(FourthOption);
        if (FifthOption != null)
            visitor.Visit(FifthOption);

        base.AcceptChildren(ref visitor);
    }
}
