/*
 * Holds a GenerateNewKeysDateOptionsType value together with up to two quoted string literals.
 * Both literals become children of this node when set. The walk visits FirstOption before
 * SecondOption, skipping nulls, and then the base children.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class GenerateKeysOptions : AstNode
{
    private GenerateNewKeysDateOptionsType _generateNewKeysDateOptionsType;
    private QuotedStringLiteral? _firstOption;
    private QuotedStringLiteral? _secondOption;

    public GenerateKeysOptions(TextRange textRange) : base(textRange) { }

    /// <summary>
    /// The kind is a plain value that the visitor never reaches, so it is read only through this
    /// getter.
    /// </summary>
    internal GenerateNewKeysDateOptionsType GetGenerateNewKeysDateOptionsType() => _generateNewKeysDateOptionsType;
    internal void SetGenerateNewKeysDateOptionsType(GenerateNewKeysDateOptionsType value) => _generateNewKeysDateOptionsType = value;

    [Child]
    internal QuotedStringLiteral? FirstOption
    {
        get => _firstOption;
        set
        {
            _firstOption = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral? SecondOption
    {
        get => _secondOption;
        set
        {
            _secondOption = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => StringResolver.GetString(-322560376);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOption != null)
            visitor.Visit(FirstOption);

        if (SecondOption != null)
            visitor.Visit(SecondOption);

        base.AcceptChildren(ref visitor);
    }
}
