using Parser.Base;

internal sealed class ForClauseNode : AstNode
{
    private Parser.TSQL.Base.ForClauseType _ForClauseType;
    private Parser.TSQL.Base.ForClauseXmlType _ForClauseXmlType;
    private Parser.TSQL.Base.ForClauseJsonType _ForClauseJsonType;
    private Parser.TSQL.Base.ForClauseElementsModifierType _ForClauseElementsModifierType;
    private System.Collections.Generic.List<Parser.TSQL.Base.ForXmlDirective> _ForXmlDirectives;
    private OwnedList<JsonDirectiveNode> _Items;
    private QuotedStringLiteral _Source;
    private QuotedStringLiteral _Filter;
    private QuotedStringLiteral _Condition;

    public ForClauseNode(TextRange textRange) : base(textRange) { }

    internal Parser.TSQL.Base.ForClauseType GetForClauseType()              => _ForClauseType;
    internal void                           SetForClauseType(Parser.TSQL.Base.ForClauseType forClauseType)  { _ForClauseType = forClauseType; }

    internal Parser.TSQL.Base.ForClauseXmlType GetForClauseXml()         => _ForClauseXmlType;
    internal void                              SetForClauseXml(Parser.TSQL.Base.ForClauseXmlType forClauseXmlType) { _ForClauseXmlType = forClauseXmlType; }

    internal Parser.TSQL.Base.ForClauseJsonType GetForClauseJson()       => _ForClauseJsonType;
    internal void                               SetForClauseJson(Parser.TSQL.Base.ForClauseJsonType forClauseJsonType) { _ForClauseJsonType = forClauseJsonType; }

    internal Parser.TSQL.Base.ForClauseElementsModifierType GetForClauseElements() => _ForClauseElementsModifierType;
    internal void                                           SetForClauseElements(Parser.TSQL.Base.ForClauseElementsModifierType forClauseElementsModifierType) { _ForClauseElementsModifierType = forClauseElementsModifierType; }

    [Child] internal QuotedStringLiteral Source    { get => _Source;    set { _Source    = value; value?.SetParentNode(this); } }
    [Child] internal QuotedStringLiteral Filter    { get => _Filter;    set { _Filter    = value; value?.SetParentNode(this); } }
    [Child] internal QuotedStringLiteral Condition { get => _Condition; set { _Condition = value; value?.SetParentNode(this); } }

    internal System.Collections.Generic.List<Parser.TSQL.Base.ForXmlDirective> XmlDirectives         { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _ForXmlDirectives ?? (_ForXmlDirectives = new System.Collections.Generic.List<Parser.TSQL.Base.ForXmlDirective>()); [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] set => _ForXmlDirectives = value; }
    [Child] internal OwnedList<JsonDirectiveNode> Items { [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)] get => _Items ?? (_Items = new OwnedList<JsonDirectiveNode>(this)); }

    public override string NodeName => "ForClause";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Source != null) visitor.Visit(Source);
        if (Filter != null) visitor.Visit(Filter);
        if (Condition != null) visitor.Visit(Condition);
        if (Items != null)
        {
            var _loop_ = Items;
            foreach (var item in _loop_)
            {
                if (item != null) visitor.Visit(item);
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
