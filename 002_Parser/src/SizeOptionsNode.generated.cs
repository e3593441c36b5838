/*
 * Holds a T-SQL size-related option group: two flags, three optional size units and up to five
 * expression parts. Only the five parts are child nodes, while the flags and units are plain
 * values reached through Get/Set pairs and stay invisible to visitors. Visitors walk FirstPart
 * through FifthPart in that order, skipping unset ones, and then the base class's children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class SizeOptionsNode : AstNode
{
    private bool clustered;
    private bool ascending;
    /// <summary>
    /// The unit is nullable, so null means no unit was given; the three units are set
    /// independently, and nothing here ties a unit to a particular part.
    /// </summary>
    private SizeUnit? sizeUnit;
    private SizeUnit? secondSizeUnit;
    private SizeUnit? thirdSizeUnit;
    private SqlExpression firstPart;
    private SqlExpression secondPart;
    private SqlExpression thirdPart;
    private SqlExpression fourthPart;
    private SqlExpression fifthPart;

    public SizeOptionsNode(TextRange textRange) : base(textRange)
    {
    }

    internal bool GetClustered() => this.clustered;

    internal void SetClustered(bool value) => this.clustered = value;

    internal bool GetAscending() => this.ascending;

    internal void SetAscending(bool value) => this.ascending = value;

    internal SizeUnit? GetSizeUnit() => this.sizeUnit;

    internal void SetSizeUnit(SizeUnit? value) => this.sizeUnit = value;

    internal SizeUnit? GetSecondSizeUnit() => this.secondSizeUnit;

    internal void SetSecondSizeUnit(SizeUnit? value) => this.secondSizeUnit = value;

    internal SizeUnit? GetThirdSizeUnit() => this.thirdSizeUnit;

    internal void SetThirdSizeUnit(SizeUnit? value) => this.thirdSizeUnit = value;

    [Child] internal SqlExpression FirstPart 
    {
        get => this.firstPart;
        set
        {
            // Replacing a part reparents only the new expression, and null clears the slot so that
            // part is skipped during visiting.
            this.firstPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SqlExpression SecondPart 
    {
        get => this.secondPart;
        set
        {
            this.secondPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SqlExpression ThirdPart 
    {
        get => this.thirdPart;
        set
        {
            this.thirdPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SqlExpression FourthPart 
    {
        get => this.fourthPart;
        set
        {
            this.fourthPart = value;
            value?.SetParentNode(this);
        }
    }

    [Child] internal SqlExpression FifthPart 
    {
        get => this.fifthPart;
        set
        {
            this.fifthPart = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322572346);

    /// <summary>
    /// With only SecondPart and FifthPart set, a visitor gets two calls in that order and then the
    /// base class's children.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstPart != null)
            visitor.Visit(FirstPart);
        if (SecondPart != null)
            visitor.Visit(SecondPart);
        if (ThirdPart != null)
            visitor.Visit(ThirdPart);
        if (FourthPart != null)
            visitor.Visit(FourthPart);
        if (FifthPart != null)
            visitor.Visit(FifthPart);

        base.AcceptChildren(ref visitor);
    }
}
