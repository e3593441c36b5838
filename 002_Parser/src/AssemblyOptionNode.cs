/*
 * One WITH option of CREATE/ALTER ASSEMBLY: the option kind and its ON/OFF value (the parsers set both).
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AssemblyOptionNode : AstNode
{
    private AssemblyOptionType _optionType;
    private OnOffOptionNode _option;

    public AssemblyOptionNode(TextRange textRange) : base(textRange)
    {
    }

    internal AssemblyOptionType GetOptionType() => _optionType;

    internal void SetOptionType(AssemblyOptionType value) => _optionType = value;

    [Child]
    internal OnOffOptionNode Option
    {
        get => _option;
        set { _option = value; value?.SetParentNode(this); }
    }

    public override string NodeName => nameof(AssemblyOptionNode);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Option != null)
            visitor.Visit(Option);
        base.AcceptChildren(ref visitor);
    }
}
