/*
 * Tree node for one index reorganize option. The option kind is a plain enum field, and up to two
 * OnOffOptionNode values are children parented here on assignment. The visitor receives
 * PrimaryValue, then SecondaryValue, then the base walk; the enum is never visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class ReorganizeIndexOptionNode : AstNode
{
    private ReorganizeIndexOptionType _type;
    private OnOffOptionNode? _primaryValue;
    private OnOffOptionNode? _secondaryValue;

    public ReorganizeIndexOptionNode(TextRange range) : base(range)
    {
    }

    /// <summary>
    /// Returns the enum's zero value until SetOptionType is called.
    /// </summary>
    internal ReorganizeIndexOptionType GetOptionType()
    {
        return _type;
    }

    internal void SetOptionType(ReorganizeIndexOptionType value)
    {
        _type = value;
    }

    [Child]
    internal OnOffOptionNode? PrimaryValue
    {
        get => _primaryValue;
        set { _primaryValue = value; value?.SetParentNode(this); }
    }

    [Child]
    internal OnOffOptionNode? SecondaryValue
    {
        get => _secondaryValue;
        set { _secondaryValue = value; value?.SetParentNode(this); }
    }


    public override string NodeName => "Semantic Reorganize Index Option Node";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (PrimaryValue != null)
        {
            visitor.Visit(PrimaryValue);
        }

        if (SecondaryValue != null)
        {
            visitor.Visit(SecondaryValue);
        }

        base.AcceptChildren(ref visitor);
    }
}
