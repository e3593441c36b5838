/*
 * Option clause node that stores a ModifyListenerOptionType together with an optional quoted
 * string literal and an optional numeric literal. The type is plain state changed only through
 * SetOptionType. Each literal is parented to this node when assigned, and AcceptChildren visits
 * the string before the number and skips any literal that is absent.
 */
using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;

#nullable enable
internal sealed class ListenerOptionClause : AstNode
{
    private ModifyListenerOptionType optionType;
    private QuotedStringLiteral? firstOption;
    private NumericLiteral? secondOption;
    public ListenerOptionClause(TextRange range) : base(range)
    {
    }
    ///< summary>Stores internal state.</summary>
    internal ModifyListenerOptionType GetOptionType()
    {
        return optionType;
    }
    
    ///< summary>Updates internal state.</summary>
    internal void SetOptionType(ModifyListenerOptionType value)
    {
        optionType = value;
    }
    
    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal QuotedStringLiteral? FirstOption
    {
        get => firstOption;
        set { firstOption = value; value?.SetParentNode(this); }
    }
    ///< summary>Gets or sets the corresponding internal component.</summary>
    [Child] internal NumericLiteral? SecondOption
    {
        get => secondOption;
        // A null value is stored without any parent call, so clearing the number leaves the string
        // untouched.
        set { secondOption = value; value?.SetParentNode(this); }
    }

    public override string NodeName =>
        StringResolver.GetString(-322563949);
    
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (FirstOption != null) { visitor.Visit(FirstOption); }
        if (SecondOption != null) { visitor.Visit(SecondOption); }
        base.AcceptChildren(ref visitor);
    }
}
